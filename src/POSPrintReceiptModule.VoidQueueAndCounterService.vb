' Appends printable lines to the shared arrayPOSReceiptData list for slips other than a normal
' sale: void and change-payment headers, queue tickets, table reference codes, coupons,
' counter-service invoice details, member privilege and reward-point summaries, and CRM member
' activation. Each routine takes its text from GetLanguageText lookups (falling back to the given
' default text), from tables read through clsVariable's database connection, or from its own
' parameters. It then adds one NewReceiptData entry per printed line, in print order. Most
' routines append to whatever the list already holds, so callers must run them in sequence.
' InsertCouponCodeIntoDataTable and InsertCRMActivateMemberIntoDataTable clear the list first and
' so start a fresh slip. CheckIsPrintOtherReceiptAsNormalReceipt does not touch the list; it only
' sets two flags.
Imports POSTypeClass.POSTransactionStructure
Imports POSTypeClass
Imports POSTypeClass.POSStructureClass
Imports FrontUtil
Imports FrontUtil.POSLanguageFunction

Partial Module POSPrintReceiptModule
    ' Global Array for print receipt.

#Region " Function for insert/add void receipt "

    '*************************************************************************************************************
    ' Function : InsertReceiptVoidHeaderIntoDataTable
    ' Purpose  : Function for insert header/staff/reason of void
    '*************************************************************************************************************
    Friend Sub InsertReceiptVoidHeaderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                    ByVal voidStaffCode As String, ByVal voidStaffName As String, ByVal voidReason As String, ByVal voidDateTime As Date, _
                                                    ByVal frontFunctionID As Integer)
        ' Builds the void header in this order: title, void time, void staff, then (except for ID
        ' 40) the optional reason and a details label, and finally a closing empty entry.
        ' frontFunctionID 37 and 40 select a different set of language keys from every other ID.
        ' For example, ID 37 uses keys 119, 120 and 121, while any other ID such as 12 uses keys
        ' 76, 77 and 78.
        Dim tmpstrLine As String

        Dim voidTitle As String
        Select Case frontFunctionID
            Case 37
                voidTitle = GetLanguageText(24, 119, "ยกเลิกการขาย")
            Case 40
                voidTitle = GetLanguageText(24, 169, "ยกเลิกเพื่อออกแบบเต็มรูป")
            Case Else
                voidTitle = GetLanguageText(24, 76, "ยกเลิกใบเสร็จ")
        End Select
        ' Entries whose first argument is 3 carry their text in the middle string argument, while
        ' entries whose first argument is 1 carry it in the first; keep that pairing when adding
        ' lines.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 1, "", voidTitle, ""))

        Select Case frontFunctionID
            Case 37, 40
                tmpstrLine = GetLanguageText(24, 120, "เวลาที่ยกเลิก :")
            Case Else
                tmpstrLine = GetLanguageText(24, 77, "เวลาที่ยกเลิก :")
        End Select
        ' The time uses the shop's receipt date-time format string and the current culture from
        ' clsUtilData, so the display depends on those settings, not on the machine locale.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 2, tmpstrLine & " " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(voidDateTime, clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString), "", ""))

        ' When the receipt format hides staff codes, only the name prints; otherwise the code and
        ' name are joined by a space, so code "0012" with name "Cashier1" gives "0012 Cashier1".
        If clsVariable.receiptFormat.NotPrintOrderStaffCode Then
            tmpstrLine = voidStaffName
        Else
            tmpstrLine = voidStaffCode & " " & voidStaffName
        End If
        Select Case frontFunctionID
            Case 37, 40
                tmpstrLine = GetLanguageText(24, 121, "ผู้ยกเลิก :") & " " & tmpstrLine
            Case Else
                tmpstrLine = GetLanguageText(24, 78, "ผู้ยกเลิก :") & " " & tmpstrLine
        End Select

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 2, tmpstrLine, "", ""))

        ' ID 40 skips both the reason and the details label. Every other ID prints the reason only
        ' when it is non-empty, but always prints the details label.
        Select Case frontFunctionID
            Case 40
                'do nothing for case partial redesign
            Case Else
                If voidReason <> "" Then
                    InsertReasonAtHeaderIntoDataTable(clsVariable, voidReason)
                End If

                tmpstrLine = GetLanguageText(24, 80, "รายละเอียด :")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, tmpstrLine, "", ""))
        End Select

        ' This empty entry is added for every ID, so the void header always ends with it,
        ' whichever branch ran above.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 4, "", "", ""))
    End Sub
    '*************************************************************************************************************

    Public Sub InsertReceiptVoidStaffSignatureIntoDataTable(ByVal clsVariable As ClassGlobalVariable)
        ' Reads layout type 20 for the current shop. An empty result falls back to three empty
        ' entries followed by a default staff line with an underline for signing; otherwise each
        ' stored line prints as it is.
        Dim receiptLayout As DataTable = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, clsUtilData.POSShopID, 20)
        If receiptLayout.Rows.Count = 0 Then
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, GetLanguageText(24, 81, "พนักงาน :") & "______________________", "", ""))
        Else
            For i As Integer = 0 To receiptLayout.Rows.Count - 1
                ' A null TextInLine is overwritten with an empty string in the fetched table
                ' before CStr runs, because CStr on DBNull throws. The row still prints, as an
                ' empty line.
                If IsDBNull(receiptLayout.Rows(i)("TextInLine")) Then
                    receiptLayout.Rows(i)("TextInLine") = ""
                End If
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", CStr(receiptLayout.Rows(i)("TextInLine")), ""))
            Next
        End If

    End Sub

#End Region

#Region " Function for insert/add change payment receipt "

    '*************************************************************************************************************
    ' Function : InsertReceiptChangePaymentHeaderIntoDataTable
    ' Purpose  : Function for insert header/staff/note of change payment
    '*************************************************************************************************************
    Public Sub InsertReceiptChangePaymentHeaderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal changeStaffCode As String, ByVal changeStaffName As String, ByVal changeDateTime As Date, ByVal transNote As String)
        ' Follows the same order as the void header: title, change time, staff, optional note,
        ' then a closing empty entry. Here every detail line uses 1 as its second argument, where
        ' the void header uses 2.
        Dim tmpstrLine As String

        tmpstrLine = GetLanguageText(24, 82, "เปลี่ยนการจ่ายเงิน")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 1, "", tmpstrLine, ""))

        tmpstrLine = GetLanguageText(24, 83, "เวลาที่เปลี่ยน :") & " " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(changeDateTime, clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, tmpstrLine, "", ""))

        ' The staff-code rule is the same as in the void header: name only when codes are hidden,
        ' otherwise code, space, name.
        If clsVariable.receiptFormat.NotPrintOrderStaffCode Then
            tmpstrLine = changeStaffName
        Else
            tmpstrLine = changeStaffCode & " " & changeStaffName
        End If
        tmpstrLine = GetLanguageText(24, 84, "ผู้ทำการเปลี่ยน :") & " " & tmpstrLine
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, tmpstrLine, "", ""))

        ' The note prints only when non-empty, as raw text with no label in front.
        If transNote <> "" Then
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, transNote, "", ""))
        End If
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 4, "", "", ""))
    End Sub
    '*************************************************************************************************************

#End Region

#Region " InsertQueueCustomerDetailIntoDataTable "

    Public Sub InsertQueueCustomerDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal shopName As String, _
                                                       ByVal queueNo As Integer, ByVal queueGroupDisplayCode As String, _
                                                       ByVal customerName As String, ByVal noCustomer As Integer, _
                                                       ByVal queueDateTime As Date, ByVal waitingQueue As Integer)
        ' Builds a queue ticket: shop name, queue label, group code plus number, an empty entry,
        ' the customer line, then optional booking time and waiting count, and a closing empty
        ' entry.
        Dim tmpstrLine As String

        ' Print Shop Name
        tmpstrLine = shopName
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 4, "", tmpstrLine, ""))

        ' Print Queue Number
        tmpstrLine = GetLanguageText(24, 85, "คิวที่")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", tmpstrLine, ""))

        ' The group code and number are joined with a space, so group "A" with queue 7 gives "A
        ' 7". An empty group code still leaves a leading space.
        tmpstrLine = queueGroupDisplayCode & " " & queueNo
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 6, "", tmpstrLine, ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 4, "", "", ""))
        ' Print Customer Name or Amount of Customer
        If customerName <> "" Then
            ' A non-empty name prints with the head count in parentheses after it; an empty name
            ' prints the count under its own label instead. Both forms put text key 88 after the
            ' number.
            tmpstrLine = GetLanguageText(24, 86, "ชื่อ  :") & " " & customerName & " (" & noCustomer & " " & GetLanguageText(24, 88, "ท่าน") & ")"
        Else
            tmpstrLine = GetLanguageText(24, 87, "จำนวนลูกค้า :") & " " & noCustomer & " " & GetLanguageText(24, 88, "ท่าน")
        End If

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, tmpstrLine, "", ""))

        ' Print Queue Date Time
        If queueDateTime <> Date.MinValue Then
            ' Date.MinValue means no booking time was given, so this line is left out for it.
            tmpstrLine = GetLanguageText(24, 89, "เวลาที่ทำการจอง :") & " " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(queueDateTime, clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, tmpstrLine, "", ""))
        End If

        ' The waiting count prints only when positive; zero or a negative value drops the line.
        If waitingQueue > 0 Then
            tmpstrLine = GetLanguageText(24, 90, "จำนวนคิวที่รอ :") & " " & waitingQueue
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, tmpstrLine, "", ""))
        End If
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
    End Sub

#End Region

#Region " Receipt Header Footer "

    ''' <summary>
    ''' Sets two ByRef flags. If isPrintOtherReceipt is not 1 on entry, the header flag is forced to
    ''' 0. If it is 1, the header flag becomes 1, and printStockOnlyType 1 or 2 can then clear
    ''' isPrintOtherReceipt: always when printStockOnlyForPayType is empty, otherwise only when
    ''' otherReceiptPayType matches an entry. Type 2 also clears the header flag in those same
    ''' cases, and any other type leaves both flags at 1. For example, type 1 with list {3,5} and
    ''' pay type 5 gives isPrintOtherReceipt 0 and header 1.
    ''' </summary>
    Friend Sub CheckIsPrintOtherReceiptAsNormalReceipt(ByVal clsVariable As ClassGlobalVariable, ByVal otherReceiptPayType As Integer, _
                                                       ByRef isPrintOtherReceipt As Integer, ByRef isPrintOtherReceiptHeader As Integer)
        ' check whether need to print other receipt
        If isPrintOtherReceipt = 1 Then
            isPrintOtherReceiptHeader = 1

            ' check whether need to print other receipt - by stock print only and pay cash
            Select Case clsVariable.printStockOnlyType
                Case 1, 2
                    If clsVariable.printStockOnlyForPayType.Length = 0 Then
                        ' Stock print only for specific pay type is not specified --> All payment is not printed
                        isPrintOtherReceipt = 0
                        If clsVariable.printStockOnlyType = 2 Then
                            isPrintOtherReceiptHeader = 0
                        End If
                    Else
                        ' This stock print only (at least one) bill that sepecified by pay type only. If pay type of this bill is not specify, then this bill is printed normally, else not printed
                        For cnt As Integer = 0 To clsVariable.printStockOnlyForPayType.Length - 1
                            ' Only the first match matters, since Exit For stops the loop;
                            ' duplicate pay types in the list change nothing.
                            If otherReceiptPayType = clsVariable.printStockOnlyForPayType(cnt) Then
                                ' here we found that it change specific pay type by print only stock, so we don't print other receipt
                                isPrintOtherReceipt = 0
                                If clsVariable.printStockOnlyType = 2 Then
                                    isPrintOtherReceiptHeader = 0
                                End If
                                Exit For
                            End If
                        Next
                    End If
            End Select
        Else
            isPrintOtherReceiptHeader = 0
        End If
    End Sub

    ''' <summary>
    ''' The header reads layout type 17 and passes each line through
    ''' RetrieveReceiptHeaderOrFooterString; the footer reads type 10 and prints text unchanged.
    ''' Both lookups are keyed by productLevelID, not by shop ID, and both branches add the same
    ''' entry shape.
    ''' </summary>
    Public Sub InsertQueueCustomerHeaderFooterIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal isPrintHeader As Boolean, ByVal productLevelID As Integer)
        Dim i As Integer
        Dim receiptLayout As DataTable
        Dim tmpstrLine As String

        If isPrintHeader = True Then
            receiptLayout = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 17)
        Else
            receiptLayout = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 10)
        End If

        For i = 0 To receiptLayout.Rows.Count - 1
            ' Get String from database
            If IsDBNull(receiptLayout.Rows(i)("TextInLine")) = True Then
                ' Null lines become empty strings and never reach the header substitution call.
                tmpstrLine = ""
            ElseIf isPrintHeader = True Then
                tmpstrLine = clsUtilData.RetrieveReceiptHeaderOrFooterString(clsVariable.POSDBUtil, clsVariable.POSConn, CStr(receiptLayout.Rows(i)("TextInLine")), clsUtilData.POSComputerProperty)
            Else
                tmpstrLine = CStr(receiptLayout.Rows(i)("TextInLine"))
            End If

            ' Insert to Dataset
            If isPrintHeader = True Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", tmpstrLine, ""))
            Else
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", tmpstrLine, ""))
            End If
        Next
    End Sub
#End Region

#Region "Coupon line"

    Public Sub InsertTransactionReferenceNoIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal referenceNo As String, ByVal tableNo As String)
        Dim strReferenceURL As String
        ' The table label and table number are added twice, first with kind 3 and then with kind
        ' 6, using the same text.
        Dim strLine As String = GetLanguageText(24, 91, "TABLE :") & " " & tableNo
        ' Print Table No
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 6, "", strLine, ""))


        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 6, "", strLine, ""))

        ' The base address comes from program property 62, with an empty default. The barcode
        ' content is that base plus "?Code=" plus the reference, so base B with reference 123
        ' gives "B?Code=123". An empty property leaves just "?Code=123".
        strReferenceURL = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(clsUtilData.POSProgramPropertyList, 62, "")

        ' Print Barcode
        strLine = strReferenceURL & "?Code=" & referenceNo
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(15, 5, strLine, "", ""))

        ' Print Reference No
        strLine = GetLanguageText(24, 92, "Code =") & " " & referenceNo
        ' After the barcode, the reference code and the bare base address print as separate text
        ' lines, both with kind 9.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 6, strLine, "", ""))

        'Print URL
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, strReferenceURL, "", ""))
    End Sub

    ''' <summary>
    ''' Clears the shared list so the coupon prints as its own slip: header lines, an empty entry,
    ''' the coupon number as a kind-14 entry, then footer lines. An empty header or footer list adds
    ''' nothing for that part.
    ''' </summary>
    Friend Sub InsertCouponCodeIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal headerList As List(Of String), ByVal couponNo As String, ByVal footerList As List(Of String))
        Dim strLine As String
        'Clear Array before insert new line
        arrayPOSReceiptData.Clear()

        'Load header
        For Each strLine In headerList
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strLine, ""))
        Next
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

        'Load Barcode
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(14, 5, couponNo, "", ""))

        'Load Footer
        For Each strLine In footerList
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strLine, ""))
        Next
    End Sub

#End Region

#Region " CAC Coding Start Here "

    ''' <summary>
    ''' Returns without adding anything when no invoice row exists. Otherwise it prints only the
    ''' first row's InvoiceNo and Customer_Name, under fixed labels that are not taken from
    ''' GetLanguageText.
    ''' </summary>
    Friend Sub CAC_InsertCounterServiceInvoiceDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer)
        Dim objInvoiceReceiveList As DataTable

        objInvoiceReceiveList = POSCAsianFeature.CACSQL.GetCounterServiceInvoiceDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "")
        If objInvoiceReceiveList.Rows.Count = 0 Then
            Return
        End If

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 4, "", "", ""))

        Dim strLine As String = "อ้างอิงการจ่ายเงินจาก"
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, strLine, "", ""))

        strLine = "Invoice No. : " & objInvoiceReceiveList.Rows(0)("InvoiceNo")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, strLine, "", ""))

        strLine = "Invoice Name : " & objInvoiceReceiveList.Rows(0)("Customer_Name")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, strLine, "", ""))
    End Sub

    ''' <summary>
    ''' A row is kept only when the IsPrintInReceipt column exists and equals 1, and each kept line
    ''' is indented by two spaces. If no row qualifies nothing prints, so the section title and its
    ''' two surrounding kind-7 entries appear only when there is at least one line.
    ''' </summary>
    Friend Sub CAC_InsertCounterServiceInvoiceOrderDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer)
        Dim objInvoiceOrderDetailList As DataTable
        objInvoiceOrderDetailList = POSCAsianFeature.CACSQL.GetCounterServiceInvoiceOrderDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
        If objInvoiceOrderDetailList.Rows.Count = 0 Then
            Return
        End If

        Dim i As Integer
        Dim arrLine(-1) As String
        For i = 0 To objInvoiceOrderDetailList.Rows.Count - 1
            If objInvoiceOrderDetailList.Columns.Contains("IsPrintInReceipt") Then
                If objInvoiceOrderDetailList.Rows(i)("IsPrintInReceipt") = 1 Then
                    ' The array starts with zero elements from arrLine(-1). Each kept row first
                    ' grows it by one slot with ReDim Preserve to its current Length, then fills
                    ' the last index.
                    ReDim Preserve arrLine(arrLine.Length)
                    arrLine(arrLine.Length - 1) = "  " & objInvoiceOrderDetailList.Rows(i)("Payment_Detail")
                End If
            End If
        Next

        If arrLine.Length = 0 Then
            Return
        End If

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

        Dim strTextLine As String = "รายละเอียด"
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, strTextLine, "", ""))

        For i = 0 To arrLine.Length - 1
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, arrLine(i), "", ""))
        Next
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))
    End Sub

    ''' <summary>
    ''' Returns with nothing added when no privilege was used. Otherwise it prints a fixed
    ''' two-column title row, then for each row the PrivilegeName with its RemainAmount in the
    ''' amount format.
    ''' </summary>
    Friend Sub CAC_InsertMemberPrivilegeDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer)
        Dim objMemberPrivilegeUsed As DataTable

        objMemberPrivilegeUsed = POSCAsianFeature.CACSQL.GetMemberPrivilegeUseDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
        If objMemberPrivilegeUsed.Rows.Count = 0 Then
            Return
        End If

        Dim i As Integer
        Dim strLine As String
        Dim strValue As String

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 4, "", "", ""))

        strLine = "รายการ"
        strValue = "จำนวนที่ยังใช้ได้"
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))
        For i = 0 To objMemberPrivilegeUsed.Rows.Count - 1
            strLine = objMemberPrivilegeUsed.Rows(i)("PrivilegeName")
            strValue = Format(objMemberPrivilegeUsed.Rows(i)("RemainAmount"), clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))
            ' An expiry line follows a privilege only when PrivilegeExpireDate is not null,
            ' formatted with the receipt date format.
            If IsDBNull(objMemberPrivilegeUsed.Rows(i)("PrivilegeExpireDate")) = False Then
                strLine = "Expire Date : " & Format(objMemberPrivilegeUsed.Rows(i)("PrivilegeExpireDate"), clsUtilData.StringFormat_PrintReceiptDate)
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, strLine, "", ""))
            End If
        Next

    End Sub

    Friend Sub CAC_InsertMemberRewardPointIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isForVoidBill As Boolean)
        Dim objMemberGenerateReward As DataTable
        Dim isSendToLoyalty As Boolean
        Dim strLine As String
        Dim strValue As String

        ' Reads reward data for type 0, first with the last argument True and, if that returns no
        ' rows, again with False. If both tries come back empty nothing prints. Only row 0 is used
        ' afterwards.
        objMemberGenerateReward = POSCAsianFeature.CACSQL.GetGenerateRewardData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 0, True)
        If objMemberGenerateReward.Rows.Count = 0 Then
            objMemberGenerateReward = POSCAsianFeature.CACSQL.GetGenerateRewardData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 0, False)
        End If
        If objMemberGenerateReward.Rows.Count = 0 Then
            Return
        End If

        ' A SuccessSendToLoyalty of 0 hides the earlier-balance line; any other value shows
        ' PreviousRewardPoint.
        If objMemberGenerateReward.Rows(0)("SuccessSendToLoyalty") = 0 Then
            isSendToLoyalty = False
        Else
            isSendToLoyalty = True
        End If

        If isSendToLoyalty Then
            strLine = GetLanguageText(24, 39, "แต้มสะสมที่แลกได้")
            strValue = Format(objMemberGenerateReward.Rows(0)("PreviousRewardPoint"), clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))
        End If
        ' A void bill uses different wording for TransactionRewardPoint; the value printed is the
        ' same field in both cases.
        If isForVoidBill Then
            strLine = GetLanguageText(24, 40, "คืนแต้มสะสมของใบเสร็จนี้")
        Else
            strLine = GetLanguageText(24, 41, "แต้มสะสมของใบเสร็จนี้")
        End If
        strValue = Format(objMemberGenerateReward.Rows(0)("TransactionRewardPoint"), clsUtilData.StringFormat_Amount)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))

        ' A kind-8 entry closes the reward block whether or not the earlier-balance line printed.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
    End Sub

    Friend Sub CAC_InsertMemberPaymentRedeemPointIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isForVoidBill As Boolean)
        Dim objMemberPayRedeemPointList As DataTable
        Dim isSendToLoyalty As Boolean
        Dim strLine As String
        Dim strValue As String

        ' Uses the same two-step lookup as the reward routine, but with type 1. Here every
        ' returned row prints, not only the first one.
        objMemberPayRedeemPointList = POSCAsianFeature.CACSQL.GetGenerateRewardData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 1, True)
        If objMemberPayRedeemPointList.Rows.Count = 0 Then
            objMemberPayRedeemPointList = POSCAsianFeature.CACSQL.GetGenerateRewardData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 1, False)
        End If
        If objMemberPayRedeemPointList.Rows.Count = 0 Then
            Return
        End If

        If isForVoidBill Then
            strLine = GetLanguageText(24, 111, "สรุปแต้มจากยกเลิกการจ่ายเงิน")
        Else
            strLine = GetLanguageText(24, 112, "สรุปแต้มจากการจ่ายเงิน")
        End If
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strLine, ""))

        For cnt As Integer = 0 To objMemberPayRedeemPointList.Rows.Count - 1
            If isForVoidBill Then
                strLine = GetLanguageText(24, 113, "คืนแต้มให้")
            Else
                strLine = GetLanguageText(24, 114, "ใช้แต้มของ")
            End If
            ' The member code is appended to the label only when it is not null; otherwise the
            ' label stands alone.
            If IsDBNull(objMemberPayRedeemPointList.Rows(cnt)("MemberCode")) = False Then
                strLine &= " " & objMemberPayRedeemPointList.Rows(cnt)("MemberCode")
            End If

            strValue = Format(objMemberPayRedeemPointList.Rows(cnt)("TransactionRewardPoint"), clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))

            If objMemberPayRedeemPointList.Rows(cnt)("SuccessSendToLoyalty") = 0 Then
                isSendToLoyalty = False
            Else
                isSendToLoyalty = True
            End If

            If isSendToLoyalty Then
                strLine = GetLanguageText(24, 115, "แต้มสะสมคงเหลือ")
                ' The remaining balance is PreviousRewardPoint plus TransactionRewardPoint, so 500
                ' and 20 give 520 in the amount format. It is shown only for rows whose
                ' SuccessSendToLoyalty is not 0.
                strValue = Format(objMemberPayRedeemPointList.Rows(cnt)("PreviousRewardPoint") + objMemberPayRedeemPointList.Rows(cnt)("TransactionRewardPoint"), clsUtilData.StringFormat_Amount)
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strLine, "", strValue))
            End If

            ' Each member row ends with its own kind-8 entry, so several members print as separate
            ' blocks.
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
        Next
    End Sub

    ''' <summary>
    ''' Clears the list, then adds the header layout 33 for the current shop, the member code and
    ''' PIN lines, and the footer layout 34. The header and footer calls both append, so this order
    ''' sets where the code and PIN sit on the slip.
    ''' </summary>
    Friend Sub InsertCRMActivateMemberIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal crmActivateMember As CRMActivateMember_Data)
        Dim strLine As String

        'Clear Array before insert new line
        arrayPOSReceiptData.Clear()

        'Load Header
        Call InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, clsUtilData.POSShopID, clsUtilData.POSComputerProperty, False, 0, 33)

        strLine = GetLanguageText(24, 154, "Code :") & " " & crmActivateMember.MemberCode
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, strLine, "", ""))

        strLine = GetLanguageText(24, 155, "PIN :") & " " & crmActivateMember.PINCode
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, strLine, "", ""))

        'Load Footer
        Call InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, 0, 0, False, clsUtilData.POSShopID, clsUtilData.POSComputerProperty, False, 0, 34)
    End Sub


#End Region

End Module
