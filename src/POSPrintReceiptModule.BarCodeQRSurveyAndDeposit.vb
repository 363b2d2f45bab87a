' Builds the trailing blocks of a printed receipt by appending rows to the shared
' arrayPOSReceiptData list: a reference barcode or text, a QR survey link, senior citizen discount
' holders, and deposit pickup details. Each routine reads the transaction row or a lookup table.
' It does nothing when its setting is 0 or its data is empty, and otherwise adds rows in the order
' they will print. The QR survey routine picks one of two URL formats from a program property.
' Both formats wrap the link in header/footer sections 36 and 37 and record the first and last row
' index of that block in startQRSurveyIndex and endQRSurveyIndex. Because rows are only appended,
' the caller's call order decides where each block lands on the receipt.
Imports POSMySQL.POSMySQL
Imports POSDBSQLFront.POSUtilSQL
Imports POSDBSQLFront.POSMemberStaff
Imports pRoMiSeUtil.QRSurvey_FullLoopFunction
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSPrintReceiptModule.PrintReceiptMySQL

Imports System.Globalization

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Picks a print type from shop settings, resolves the string to print, then appends a marker
    ''' row and one value row. Dine-in (SaleMode 1) reads the shop-level property, while other sale
    ''' modes use the first matching row of the per-sale-mode table. A failed lookup or a value of 0
    ''' prints nothing, not even the marker row. The DBNull-to-"" lines below write back into the
    ''' caller's DataRow.
    ''' </summary>
    Friend Sub InsertReceiptBarCodeIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal isPrintBillDetail As Boolean, ByVal rTransDetail As DataRow, ByVal receiptNo As String)
        Dim typePrintReceiptNo As Integer = 0
        Dim printReceiptNo As String
        If rTransDetail("SaleMode") = 1 Then  ''Dine In
            Try
                '''' Parameter of typePrintReceiptCode from programproperty is is NOT HardCode
                If FrontUtil.clsUtilData.POSShopProperty("PrintReferenceBarCodeInReceipt") <> 0 Then
                    typePrintReceiptNo = FrontUtil.clsUtilData.POSShopProperty("PrintReferenceBarCodeInReceipt") ''เอาค่า Paratemeter ใส่ตัวแปรนี้
                End If
            Catch ex As Exception
                typePrintReceiptNo = 0
            End Try
        Else
            Try
                ' The loop stops at the first row whose SaleMode matches. If none matches, or that
                ' row's value is 0, the type stays 0 and the sub exits.
                For rowIndex As Integer = 0 To FrontUtil.clsUtilData.POSShopSaleModeProperty.Rows.Count - 1
                    If rTransDetail("SaleMode") = FrontUtil.clsUtilData.POSShopSaleModeProperty.Rows(rowIndex)("SaleMode") Then ''Find SaleModeID in this shop and then get Parameter Relate
                        If FrontUtil.clsUtilData.POSShopSaleModeProperty.Rows(rowIndex)("PrintReferenceBarCodeInReceipt") <> 0 Then
                            typePrintReceiptNo = FrontUtil.clsUtilData.POSShopSaleModeProperty.Rows(rowIndex)("PrintReferenceBarCodeInReceipt")
                        End If
                        Exit For
                    End If
                Next
            Catch ex As Exception
                typePrintReceiptNo = 0
            End Try

        End If
        If typePrintReceiptNo = 0 Then Exit Sub


        '''' Insert RecHeader29 Type 3 "พิมพ์บาร์โค้ด"
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))


        ' For the special company the type is forced to 3. The shop setting then only decides
        ' whether anything prints, and the reference number always goes through the 1, 3, 5 branch
        ' below.
        Select Case FrontUtil.clsUtilData.POSMainSystemCompany
            Case POSTypeClass.MainSystemForCompany.Jalrivia ''Special . Jalrivia

            If IsDBNull(rTransDetail("ReferenceNo")) Then rTransDetail("ReferenceNo") = ""
            printReceiptNo = rTransDetail("ReferenceNo")
            typePrintReceiptNo = 3 '' Change receipt type to Print ReferenceNo

            Case Else
            ' Types 5, 6 and any other non-zero value fall to Case Else and print receiptNo. In
            ' the next Select, 5 and 6 add a row, while values above 6 add none. For example, type
            ' 6 with receiptNo "R001" adds a row of type 15 holding "R001".
            Select Case typePrintReceiptNo
                Case 1, 2  ''TransID.ComID
                    ' Types 1 and 2 encode the transaction and computer IDs when printing a bill
                    ' detail. Otherwise they encode the closing computer, document type, year,
                    ' month and receipt ID.
                    If isPrintBillDetail = True Then ''Customer PrintBill
                        printReceiptNo = pRoMiSeUtil.pRoMiSeUtil.CreateStringForPrintBarCodeAtPrintbillDetail(rTransDetail("TransactionID"), rTransDetail("ComputerID"))
                    Else ''OnClose
                        printReceiptNo = pRoMiSeUtil.pRoMiSeUtil.CreateStringForPrintDepositDeliveryBarCode(rTransDetail("CloseComputerID"), rTransDetail("DocType"), rTransDetail("ReceiptYear"), rTransDetail("ReceiptMonth"), rTransDetail("ReceiptID"))
                    End If
                Case 3, 4 ''Reference No
                    If IsDBNull(rTransDetail("ReferenceNo")) Then rTransDetail("ReferenceNo") = ""
                    printReceiptNo = rTransDetail("ReferenceNo")
                Case Else
                    printReceiptNo = receiptNo ''Default is ReceiptNo
            End Select

        End Select

        ' An empty reference number, including a DBNull turned into "", leaves only the marker
        ' row.
        If printReceiptNo <> "" Then
            ' Odd types go to row type 14 and even types to row type 15.
            Select Case typePrintReceiptNo

                Case 1, 3, 5 '' insert ReceiptNo, ReferenceNo, JalriviaReferenceNo
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(14, 3, printReceiptNo, "", ""))

                Case 2, 4, 6 '' insert ReceiptNoBarCode, ReferenceBarCode, JalriviaBarCode
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(15, 3, printReceiptNo, "", ""))

            End Select
        End If

    End Sub

    ''' <summary>
    ''' The chosen routine builds the whole survey block and sets both QR index fields; for other
    ''' property values the fields are left untouched.
    ''' </summary>
    Friend Sub InsertQRSurveyIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal rTransDetail As DataRow, ByVal receiptNo As String)
        ' The QR survey property selects the survey format; 0 or any other value prints no QR.
        Select Case GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintQRSurveyInBill, 0)
            Case 1
                InsertQRSurveyForSysariaIntoDataTable(clsVariable, rTransDetail, receiptNo)

            Case 2
                InsertQRSurveyForFullLoopIntoDataTable(clsVariable, rTransDetail, receiptNo)
        End Select
    End Sub
    ''' <summary>
    ''' Builds the URL as SurveyDomain followed by the path returned from
    ''' CreateQRSurveyFullLoopUniquePath, which receives the shop code, Project_ID and the
    ''' transaction row. The config lookup is called with no shop argument, and only its first row
    ''' is used.
    ''' </summary>
    Private Sub InsertQRSurveyForFullLoopIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal rTransDetail As DataRow, ByVal receiptNo As String)
        Dim qrURL As String = ""
        'สร้าง URL ไว้เติมหลัง surveyDomain, qrserveydomain
        Dim qrSurveyConfigTable As DataTable = GetQRSurveyConfigForFullLoop(clsVariable.POSDBUtil, clsVariable.POSConn)
        Dim shopCode As String
        Dim projectCode As String = ""
        'Project_ID  
        If qrSurveyConfigTable.Rows.Count = 0 Then
            ' Without a config row FullLoop prints no QR, whereas the Sysaria path goes on with an
            ' empty domain and brand.
            Exit Sub
        Else
            If IsDBNull(qrSurveyConfigTable.Rows(0)("SurveyDomain")) Then qrSurveyConfigTable.Rows(0)("SurveyDomain") = ""
            If IsDBNull(qrSurveyConfigTable.Rows(0)("Project_ID")) Then qrSurveyConfigTable.Rows(0)("Project_ID") = ""

            qrURL = qrURL & qrSurveyConfigTable.Rows(0)("SurveyDomain")

            projectCode = qrSurveyConfigTable.Rows(0)("Project_ID")
        End If

        'shopCode
        shopCode = GetQRSurveyShopCodeForFullLoop(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(rTransDetail("ShopID")))
        'มีแค่บางร้านเท่านั้น ในฟังก์ชั่นนี้จะส่งสำหรับบางร้าน

        projectCode = CreateQRSurveyFullLoopUniquePath(shopCode, projectCode, rTransDetail)

        ' At this point projectCode holds the generated path rather than Project_ID. It is logged
        ' with the transaction keys before being appended to the domain.
        FrontUtil.clsUtilData.WriteDataToLogFile("QR Survey For FullLoop : " & projectCode & " For TransactionID = " & rTransDetail("TransactionID") & " AND ComputerID = " & rTransDetail("ComputerID"), " ")


        qrURL = qrURL & projectCode

        ' startQRSurveyIndex is the row count before section 36 is inserted, which is the index of
        ' the block's first row. endQRSurveyIndex, taken after section 37, is the index of its
        ' last row. If both sections add nothing, the block is the single URL row.
        startQRSurveyIndex = arrayPOSReceiptData.Count
        InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, FrontUtil.clsUtilData.POSShopID, FrontUtil.clsUtilData.POSComputerProperty, False, 0, 36)

        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(15, 3, qrURL, "", ""))

        InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, FrontUtil.clsUtilData.POSShopID, FrontUtil.clsUtilData.POSComputerProperty, False, 0, 37)
        endQRSurveyIndex = arrayPOSReceiptData.Count - 1
    End Sub
    ''' <summary>
    ''' Builds a query-string URL: SurveyDomain, then brand, branch, ticket, dt, channel and
    ''' membercode, in that order, joined with "&amp;". The domain is prepended unchanged, so it
    ''' must already end with whatever the survey site expects before "brand=". With no config row
    ''' the URL starts directly at "brand=" with an empty brand. Config is read for the terminal's
    ''' shop, while the branch code comes from the transaction's ShopID.
    ''' </summary>
    Private Sub InsertQRSurveyForSysariaIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal rTransDetail As DataRow, ByVal receiptNo As String)
        Dim qrURL As String = ""

        'สร้าง URL ไว้เติมหลัง surveyDomain, qrserveydomain
        Dim qrSurveyConfigTable As DataTable = GetQRSurveyConfig(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.POSShopID)
        Dim BrandCode As String
        If qrSurveyConfigTable.Rows.Count = 0 Then
            BrandCode = ""
        Else

            If IsDBNull(qrSurveyConfigTable.Rows(0)("SurveyDomain")) Then qrSurveyConfigTable.Rows(0)("SurveyDomain") = ""
            If IsDBNull(qrSurveyConfigTable.Rows(0)("BrandCode")) Then qrSurveyConfigTable.Rows(0)("BrandCode") = ""

            qrURL = qrURL & qrSurveyConfigTable.Rows(0)("SurveyDomain")

            BrandCode = qrSurveyConfigTable.Rows(0)("BrandCode")
        End If

        qrURL = qrURL & "brand=" & BrandCode & "&"

        Dim receiptNumber As String
        Dim shopCode As String = GetShopCode(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(rTransDetail("ShopID")))
        qrURL = qrURL & "branch=" & shopCode & "&"
        receiptNumber = GetReceiptDocTypeHeader(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(rTransDetail("DocType")), CInt(rTransDetail("CloseComputerID")))
        ' Keeps only the digit characters of the receipt document-type header; they become the
        ' ticket prefix.
        Dim onlyNumber As String = ""
        For ind As Integer = 0 To Len(receiptNumber) - 1
            If IsNumeric(receiptNumber(ind)) = True Then
                onlyNumber = onlyNumber & receiptNumber(ind)
            End If
        Next
        ' Worked example: header digits "01", ReceiptID 42, ReceiptMonth 3 and ReceiptYear YY give
        ' "000042", then "3YY000042", then "03YY000042", and finally the ticket "0103YY000042".
        ' IDs longer than six digits are kept unpadded.
        receiptNumber = rTransDetail("ReceiptID")
        While Len(receiptNumber) < 6
            receiptNumber = "0" & receiptNumber
        End While
        receiptNumber = rTransDetail("ReceiptMonth") & rTransDetail("ReceiptYear") & receiptNumber
        If rTransDetail("ReceiptMonth") < 10 Then
            receiptNumber = "0" & receiptNumber
        End If
        receiptNumber = onlyNumber & receiptNumber
        qrURL = qrURL & "ticket=" & receiptNumber & "&"

        ' Invariant culture keeps the dt value in the Gregorian calendar with fixed digits,
        ' whatever the terminal's current culture is.
        Dim culture = System.Globalization.CultureInfo.InvariantCulture

        Dim paidTime As DateTime = rTransDetail("PaidTime")
        qrURL = qrURL & "dt=" & paidTime.ToString("yyyyMMddHHmmss", culture) & "&"


        ' Sale modes 1, 2 and 3 map to DI, TA and DL, and any other mode is sent as DI. The
        ' receiptNumber variable is reused here as scratch.
        Select Case rTransDetail("SaleMode")
            Case 1
                receiptNumber = "DI"
            Case 2
                receiptNumber = "TA"
            Case 3
                receiptNumber = "DL"
            Case Else
                receiptNumber = "DI"
        End Select

        qrURL = qrURL & "channel=" & receiptNumber & "&"


        ' A transaction with no member discount (ID 0) sends the fixed code "99999999"; otherwise
        ' the member's code is looked up.
        If rTransDetail("MemberDiscountID") = 0 Then
            receiptNumber = "99999999"
        Else
            receiptNumber = GetMemberCodeFromMemberID(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(rTransDetail("MemberDiscountID")))
        End If
        qrURL = qrURL & "membercode=" & receiptNumber

        ' Same bracketing as the other survey format: the index fields mark the first and last
        ' rows of the 36, URL, 37 block.
        startQRSurveyIndex = arrayPOSReceiptData.Count

        InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, FrontUtil.clsUtilData.POSShopID, FrontUtil.clsUtilData.POSComputerProperty, False, 0, 36)

        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(15, 3, qrURL, "", ""))

        InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, FrontUtil.clsUtilData.POSShopID, FrontUtil.clsUtilData.POSComputerProperty, False, 0, 37)
        endQRSurveyIndex = arrayPOSReceiptData.Count - 1
    End Sub

    ''' <summary>
    ''' Adds a marker row and a title line only when the transaction has senior citizen discount
    ''' records, then two lines per record: the name and the citizen ID. DBNull fields become "" in
    ''' the fetched table, so the string concatenation never meets a DBNull. For example, two
    ''' holders give 2 + 4 = 6 rows.
    ''' </summary>
    Friend Sub InsertSCDDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer)
        Dim tSCD As DataTable = PrintReceiptMySQL.GetSCDDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
        If tSCD.Rows.Count = 0 Then Exit Sub


        '''''''' insert Transaction Detail  type 8 = 2+Column indecate SCD
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))

        Dim strPrintData As String = "Senior Citizen Discount : "
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, strPrintData, "", ""))

        For i As Integer = 0 To tSCD.Rows.Count - 1


            If IsDBNull(tSCD.Rows(i)("FirstName")) Then tSCD.Rows(i)("FirstName") = ""
            If IsDBNull(tSCD.Rows(i)("LastName")) Then tSCD.Rows(i)("LastName") = ""
            If IsDBNull(tSCD.Rows(i)("CitizenID")) Then tSCD.Rows(i)("CitizenID") = ""

            strPrintData = "- Citizen Name :  " & tSCD.Rows(i)("FirstName") & "  " & tSCD.Rows(i)("LastName")
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, strPrintData, "", ""))
            strPrintData = "  Citizen ID : " & tSCD.Rows(i)("CitizenID")
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, strPrintData, "", ""))

        Next
    End Sub
    ''' <summary>
    ''' Appends the deposit block: a marker row, the customer name, a pickup date line and a phone
    ''' line, all under section 4. The date and phone lines are always added, so when their values
    ''' are empty the label prints alone.
    ''' </summary>
    Friend Sub InsertDepositDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal customerName As String, ByVal pickupDateTime As DateTime, ByVal dtDepositAddress As DataTable)
        '''''''' insert Transaction Detail  type 8
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 4, "", "", ""))

        '''''' insert Name Customer 
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 4, FrontUtil.POSLanguageFunction.GetLanguageText(24, 17, "Customer") & " " & customerName, "", ""))
        Dim strDate As String = FrontUtil.POSLanguageFunction.GetLanguageText(24, 21, "วันรับของ : ")
        ' The date is only filled when the address table has a row. pickupDateTime takes priority
        ' unless it equals Nothing (the DateTime default); then the first row's DeliveryDate is
        ' used if it is not DBNull. With no address row, a supplied pickupDateTime is not printed.
        If dtDepositAddress.Rows.Count <> 0 Then
            If pickupDateTime <> Nothing Then
                strDate = strDate & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(pickupDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptDateTime, FrontUtil.clsUtilData.CurrentCultureString)
            Else
                If Not IsDBNull(dtDepositAddress.Rows(0)("DeliveryDate")) Then
                    strDate = strDate & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(CDate(dtDepositAddress.Rows(0)("DeliveryDate")), FrontUtil.clsUtilData.StringFormat_PrintReceiptDateTime, FrontUtil.clsUtilData.CurrentCultureString)
                End If
            End If
        End If
        '''''' insert Delivery Date And Time 
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 4, strDate, "", ""))


        ' strDate is reused to build the phone text: the telephone and the mobile joined by a
        ' comma, so T and M give "T,M". Either one alone prints without a comma, and neither
        ' leaves just the label.
        strDate = ""
        If dtDepositAddress.Rows.Count <> 0 Then
            If IsDBNull(dtDepositAddress.Rows(0)("DeliveryTelephone")) Then dtDepositAddress.Rows(0)("DeliveryTelephone") = ""
            If IsDBNull(dtDepositAddress.Rows(0)("DeliveryMobile")) Then dtDepositAddress.Rows(0)("DeliveryMobile") = ""


            If dtDepositAddress.Rows(0)("DeliveryTelephone") <> "" Then
                strDate = dtDepositAddress.Rows(0)("DeliveryTelephone")
            End If
            If dtDepositAddress.Rows(0)("DeliveryMobile") <> "" Then
                If strDate <> "" Then strDate = strDate & ","
                strDate = strDate & dtDepositAddress.Rows(0)("DeliveryMobile")
            End If
        End If
        strDate = FrontUtil.POSLanguageFunction.GetLanguageText(24, 22, "Tel. :") & " " & Trim(strDate)
        ''''''' insert Tel No
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strDate, "", ""))

    End Sub

End Module
