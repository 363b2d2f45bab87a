' Builds the printable rows for four kinds of slip: a queue ticket, a transaction reference
' number, a deposit list grouped by date, and a TELROMEX redeem loyalty receipt. It also records
' receipt events in the electronic journal tables. Each Prepare method first empties the shared
' arrayPOSReceiptData list through ClearArrayReceiptListAndResetIndex, then reads what it needs
' from the database. It appends rows in print order, directly through
' PrintReceiptOrder_Data.NewReceiptData or through POSPrintReceiptModule helpers, so the list
' holds only the current slip when it is read afterward. Each Save method reads the server clock
' once and reuses that text for all its writes. It updates or inserts journal rows for one
' transaction (transID with transComID) and finishes by calling
' SaveAllDataPrintReceiptDetailForEJournal with a value pair of its own.
Option Explicit On

Imports POSTypeClass
Imports pRoMiSeProgramProperty
Imports FrontUtil
Imports POSDBSQLFront
Imports pRoMiSeUtil

Partial Module PreparePrintReceiptFunction

#Region "Prepare Data from DesktopMobileTable (For Print Single Receipt of Desktop/Mobile)"

    ''' <summary>
    ''' เตรียมข้อความสำหรับการ Print สำหรับคิวห้อง DateTime และ รายชื่อ
    ''' </summary>
    ''' <remarks>สร้าง Procedure : TELROMEX_008_002</remarks>
    Friend Sub PrepareDataForPrintQueueCustomer(clsVariable As ClassGlobalVariable,
                                                queueID As Integer,
                                                shopID As Integer,
                                                fromFrontTable As Boolean)
        '///// Reset Array Receipt Detail
        Call ClearArrayReceiptListAndResetIndex()

        '//////////////////////////////////////////////////////////////////
        '//////////////////////// Insert Receipt Detail
        Dim dtCustomer As DataTable = PrintReceiptMySQL.GetQueueCustomerDetail(clsVariable.POSDBUtil, _
                                                                                clsVariable.POSConn, _
                                                                                queueID, _
                                                                                shopID, _
                                                                                fromFrontTable)
        ' Only the first returned row is read below. With no row the method returns after the list
        ' was already cleared, so the caller gets an empty receipt list rather than a partial one.
        If (dtCustomer.Rows.Count = 0) Then Exit Sub

        '------- GET VALUE
        Dim szCustomerName As String
        Dim dQueueDate As Date
        Dim dInsertDateTime As Date

        ' Each nullable text or date column falls back to an empty string or Date.MinValue on
        ' DBNull, while ProductLevelName, QueueIndex and NoOfCustomer are passed to the detail
        ' insert without such a check.
        If (Not (IsDBNull(dtCustomer.Rows(0).Item("CustomerName")))) Then
            szCustomerName = dtCustomer.Rows(0).Item("CustomerName")
        Else
            szCustomerName = ""
        End If

        ' This fallback is written back into the row itself rather than a local, because the row's
        ' cell is what gets passed to the detail insert further down; the DataTable returned by
        ' GetQueueCustomerDetail is therefore modified in place.
        If IsDBNull(dtCustomer.Rows(0).Item("QueueGroupDisplayCode")) = True Then
            dtCustomer.Rows(0).Item("QueueGroupDisplayCode") = ""
        End If

        If (Not (IsDBNull(dtCustomer.Rows(0).Item("QueueDate")))) Then
            dQueueDate = dtCustomer.Rows(0).Item("QueueDate")
        Else
            dQueueDate = Date.MinValue
        End If
        If (Not (IsDBNull(dtCustomer.Rows(0).Item("InsertDateTime")))) Then
            dInsertDateTime = dtCustomer.Rows(0).Item("InsertDateTime")
        Else
            dInsertDateTime = Date.MinValue
        End If

        ' Counts the queues ahead of this one from the queue date and insert time, both turned
        ' into MySQL text first; a missing date reaches this call as Date.MinValue in the same
        ' format. The count is then printed by the detail insert, which sits between the two
        ' InsertQueueCustomerHeaderFooterIntoDataTable calls (first with True, then with False),
        ' so the rows come out in that order.
        Dim intQueueBeforeThis As Integer = PrintReceiptMySQL.GetWaitingQueue(clsVariable.POSDBUtil, _
                                                                                clsVariable.POSConn, _
                                                                                queueID, _
                                                                                shopID, _
                                                                                pRoMiSeUtil.FormatDateForMySQL(dQueueDate), _
                                                                                pRoMiSeUtil.FormatDateTimeForMySQL(dInsertDateTime), _
                                                                                True)

        '----------- Insert Header Queue Customer Design
        Call POSPrintReceiptModule.InsertQueueCustomerHeaderFooterIntoDataTable(clsVariable, _
                                                                                True, _
                                                                                shopID)

        '----------- Insert Queue Customer Detail
        Call POSPrintReceiptModule.InsertQueueCustomerDetailIntoDataTable(clsVariable, _
                                                                            dtCustomer.Rows(0).Item("ProductLevelName"), _
                                                                            dtCustomer.Rows(0).Item("QueueIndex"), _
                                                                            dtCustomer.Rows(0).Item("QueueGroupDisplayCode"), _
                                                                            szCustomerName, _
                                                                            dtCustomer.Rows(0).Item("NoOfCustomer"), _
                                                                            dInsertDateTime, _
                                                                            intQueueBeforeThis)

        '----------- Insert Footer Queue Customer Design
        Call POSPrintReceiptModule.InsertQueueCustomerHeaderFooterIntoDataTable(clsVariable, _
                                                                                False, _
                                                                                shopID)

    End Sub

    ''' <summary>
    ''' เตรียมข้อความสำหรับการ Print สำหรับรหัสอ้างอิงรายการ
    ''' </summary>
    ''' <remarks>สร้าง Procedure : TELROMEX_008_003</remarks>
    Friend Sub PrepareDataForPrintTransactionReferenceNo(clsVariable As ClassGlobalVariable,
                                                         transID As Integer,
                                                         transComID As Integer,
                                                         fromFrontTable As Boolean)
        '///// Reset Array Receipt Detail
        Call ClearArrayReceiptListAndResetIndex()

        '//////////////////////////////////////////////////////////////////
        '//////////////////////// Insert Receipt Detail
        Dim dtTransfer As DataTable = PrintReceiptMySQL.GetTransferReferenceDetail(clsVariable.POSDBUtil, _
                                                                                    clsVariable.POSConn, _
                                                                                    transID, _
                                                                                    transComID, _
                                                                                    fromFrontTable)
        ' As with the queue slip, no row leaves the freshly cleared list empty; otherwise only the
        ' first row's TableName and ReferenceNo are used, each defaulting to an empty string on
        ' DBNull, and both go to a single insert.
        If (dtTransfer.Rows.Count = 0) Then Exit Sub

        '------- GET VALUE
        Dim szReferenceNo As String
        Dim szTableName As String

        If (Not (IsDBNull(dtTransfer.Rows(0).Item("TableName")))) Then
            szTableName = dtTransfer.Rows(0).Item("TableName")
        Else
            szTableName = ""
        End If
        If (Not (IsDBNull(dtTransfer.Rows(0).Item("ReferenceNo")))) Then
            szReferenceNo = dtTransfer.Rows(0).Item("ReferenceNo")
        Else
            szReferenceNo = ""
        End If

        '----------- Insert Transaction Reference No
        Call POSPrintReceiptModule.InsertTransactionReferenceNoIntoDataTable(clsVariable, _
                                                                            szReferenceNo, _
                                                                            szTableName)

    End Sub

    ''' <summary>
    ''' เตรียมข้อความสำหรับการ Print สำหรับรายการมัดจำตามวันที่
    ''' </summary>
    ''' <remarks>สร้าง Procedure : TELROMEX_040_00</remarks>
    Friend Sub PrepareDataForPrintDepositListByProduct(clsVariable As ClassGlobalVariable,
                                                       depositProductList As List(Of Data_DepositProductDetailByDate))
        ' intLoop is both the running item number printed before each product and the marker for
        ' whether any item has been written yet; it is never reset between date groups, so
        ' numbering continues across the whole list.
        Dim intLoop As Short
        Dim szLineText As String

        ' Starting at Date.MinValue makes the first item open a date group, unless its own
        ' dViewDate is Date.MinValue, in which case no date line is printed before it.
        Dim dOldDateTime As Date = Date.MinValue
        Dim objData As Data_DepositProductDetailByDate

        '///// Reset Array Receipt Detail
        Call ClearArrayReceiptListAndResetIndex()

        ' Clearing happens before this check, so an empty list yields an empty receipt without
        ' even the title row.
        If (depositProductList.Count = 0) Then Exit Sub

        '///// รายการต่าง ๆ ที่มีการมัดจำไว้
        szLineText = POSLanguageFunction.GetLanguageText(24, 4, "รายการต่าง ๆ ที่มีการมัดจำไว้")
        ' Title row, added once above all date groups.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 2, "", szLineText, ""))

        intLoop = 0
        For Each objData In depositProductList
            ' A date line is written only when dViewDate differs from the previous item's, so
            ' grouping relies on the caller passing items already ordered by date. Example: dates
            ' D1, D1, D2 give title, D1 line, items 1 and 2, the empty row, D2 line, item 3; dates
            ' D1, D2, D1 would print D1 as two separate groups.
            If ((objData.dViewDate <> dOldDateTime)) Then
                ' intLoop is still zero only while handling the first item, so the empty row goes
                ' between groups and never above the first one.
                If (intLoop <> 0) Then
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))
                End If

                ' The heading wording comes from the item that opens the group: pickup-date text
                ' when bViewByPickupDate is set, deposit-date text otherwise; both use the same
                ' date format and culture from clsUtilData.
                If (objData.bViewByPickupDate) Then
                    szLineText = POSLanguageFunction.GetLanguageText(24, 5, "วันรับของ :") & " " & _
                                    pRoMiSeUtil.FormatDateTimeForDisplay(objData.dViewDate, clsUtilData.StringFormat_Date, clsUtilData.CurrentCultureString)
                Else
                    szLineText = POSLanguageFunction.GetLanguageText(24, 6, "วันที่มัดจำ :") & " " & _
                                 pRoMiSeUtil.FormatDateTimeForDisplay(objData.dViewDate, clsUtilData.StringFormat_Date, clsUtilData.CurrentCultureString)
                End If
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", szLineText, ""))

                ' Remembering the printed date is what suppresses the heading for following items
                ' with the same date.
                dOldDateTime = objData.dViewDate
            End If

            intLoop = intLoop + 1
            ' The number is joined with the & operator, so the third item prints as "3. " followed
            ' by the product name; the amount goes into the last text field formatted with
            ' StringFormat_Amount.
            szLineText = intLoop & ". " & objData.szProductName
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, szLineText, "", Format(objData.fAmount, clsUtilData.StringFormat_Amount)))
        Next
    End Sub

    ''' <summary>
    ''' เตรียมข้อความสำหรับการ Print สำหรับใบเสร็จคูปอง Redeem Loyalty Point
    ''' </summary>
    ''' <param name="clsVariable">ClassGlobalVariable</param>
    ''' <param name="transID">ID ของรายการ</param>
    ''' <param name="transComID">ID ของเครื่อง ที่เปิดบิล</param>
    ''' <param name="transactionReceiptNo">เลขที่รายการ</param>
    Friend Sub PrepareDataForTELROMEXRedeemLoyaltyReceipt(clsVariable As ClassGlobalVariable,
                                                     transID As Integer,
                                                     transComID As Integer,
                                                     transactionReceiptNo As String,
                                                     isFrontTable As Boolean,
                                                     reprintReceiptType As ReprintType)
        '///// Reset Array Receipt Detail
        Call ClearArrayReceiptListAndResetIndex()

        ' Everything inside the With block runs under one Try, so a failure in any lookup or
        ' insert stops the receipt where it is: rows already appended stay in arrayPOSReceiptData,
        ' a message box shows the error and the error is written to the database.
        With clsVariable
            '////////////////////////////////////////////////////////////////////////////////////////////////////
            '////////////////////////////////////////////////////////////////////////////////////////////////////
            '//////////////////////// Insert Receipt Number And Customer Detail
            Try
                ' Rows(0) is read below without a row-count check, so an empty result raises an
                ' exception that ends in the Catch at the bottom instead of an early exit as in
                ' the other Prepare methods.
                Dim dtTransactionDetail As DataTable = POSDBSQLFront.POSManageTransaction.GetTransactionDetail(.POSDBUtil, _
                                                                                                                .POSConn, _
                                                                                                                transID, _
                                                                                                                transComID, _
                                                                                                                isFrontTable)
                Dim dt As DataTable
                Dim drPOS As DataRow
                ' The header uses the properties of the computer that closed the bill. When that
                ' is this workstation the cached clsUtilData.POSComputerProperty row is reused
                ' without a query; otherwise the closing computer's row is fetched, and if none is
                ' found the local row is used, so every branch assigns drPOS.
                If (clsUtilData.POSComputerID = dtTransactionDetail.Rows(0).Item("CloseComputerID")) Then
                    drPOS = clsUtilData.POSComputerProperty
                Else
                    dt = POSDBSQLFront.POSUtilSQL.GetComputerProperty(.POSDBUtil, _
                                                                        .POSConn, _
                                                                        dtTransactionDetail.Rows(0).Item("CloseComputerID"))
                    If (dt.Rows.Count = 0) Then
                        drPOS = clsUtilData.POSComputerProperty
                    Else
                        drPOS = dt.Rows(0)
                    End If
                End If

                Dim dBillDate As Date

                ' Only these two ReprintType values add anything here; for any other value the
                ' receipt starts directly with the receipt number and customer block.
                Select Case reprintReceiptType
                    Case ReprintType.ReprintReceipt
                        ' Both branches insert the same header, built from the transaction's
                        ' SaleMode, the terminal's POSShopID and the drPOS row chosen above.
                        Call POSPrintReceiptModule.InsertReceiptHeaderFooterIntoDataTable(clsVariable, _
                                                                                            True, _
                                                                                            0, _
                                                                                            dtTransactionDetail.Rows(0).Item("SaleMode"), _
                                                                                            True, _
                                                                                            clsUtilData.POSShopID, _
                                                                                            drPOS, _
                                                                                            True, _
                                                                                            0, _
                                                                                            35)
                    ' For a void print the void header is inserted before the normal receipt
                    ' header, so it appears above it. VoidTime falls back to the database server's
                    ' current time when DBNull, and staff code and first name fall back to empty
                    ' strings when the void staff lookup returns no row.
                    Case ReprintType.PrintVoidTransaction
                        Dim szStaffCode As String
                        Dim szStaffName As String
                        Dim szVoidReason As String
                        Dim dVoidDate As Date

                        Dim dtVoidStaff As DataTable
                        If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("VoidReason")))) Then
                            szVoidReason = dtTransactionDetail.Rows(0).Item("VoidReason")
                        Else
                            szVoidReason = ""
                        End If

                        If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("VoidTime")))) Then
                            dVoidDate = dtTransactionDetail.Rows(0).Item("VoidTime")
                        Else
                            dVoidDate = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(.POSDBUtil, .POSConn)
                        End If

                        dtVoidStaff = POSDBSQLFront.POSMemberStaff.GetStaffDetail(.POSDBUtil, _
                                                                  .POSConn, _
                                                                  dtTransactionDetail.Rows(0).Item("VoidStaffID"))
                        If (dtVoidStaff.Rows.Count = 0) Then
                            szStaffCode = ""
                            szStaffName = ""
                        Else
                            szStaffCode = dtVoidStaff.Rows(0).Item("StaffCode")
                            szStaffName = dtVoidStaff.Rows(0).Item("StaffFirstName")
                        End If
                        Call POSPrintReceiptModule.InsertReceiptVoidHeaderIntoDataTable(clsVariable, _
                                                                                        szStaffCode, _
                                                                                        szStaffName, _
                                                                                        szVoidReason, _
                                                                                        dVoidDate, _
                                                                                        36)
                        Call POSPrintReceiptModule.InsertReceiptHeaderFooterIntoDataTable(clsVariable, _
                                                                                            True, _
                                                                                            0, _
                                                                                            dtTransactionDetail.Rows(0).Item("SaleMode"), _
                                                                                            True, _
                                                                                            clsUtilData.POSShopID, _
                                                                                            drPOS, _
                                                                                            True, _
                                                                                            0, _
                                                                                            35)
                End Select

                Dim szPaidTime As String
                Dim szPaidStaffCode As String
                Dim szPaidStaffName As String

                Dim szTransactionName As String
                Dim intNoCustomer As Integer = 0

                Dim dBeginTime As DateTime
                Dim dEndTime As DateTime
                Dim dPaidTime As DateTime

                ' This holds the paid time as display text. The same
                ' text is passed to both the customer block and the redeem detail.
                If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("PaidTime")))) Then
                    szPaidTime = pRoMiSeUtil.FormatDateTimeForDisplay(dtTransactionDetail.Rows(0).Item("PaidTime"), clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)
                Else
                    ' Without PaidTime the printed time combines the sale's calendar day with the
                    ' workstation clock's current hour, minute and second from Now, so a later
                    ' print shows the sale day but the time of printing.
                    dBillDate = dtTransactionDetail.Rows(0).Item("SaleDate")
                    dPaidTime = New Date(dBillDate.Year, dBillDate.Month, dBillDate.Day, Now.Hour, Now.Minute, Now.Second)
                    szPaidTime = pRoMiSeUtil.FormatDateTimeForDisplay(dPaidTime, clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)
                End If

                Dim dtPaidStaff As DataTable
                dtPaidStaff = POSDBSQLFront.POSMemberStaff.GetStaffDetail(.POSDBUtil, _
                                                                          .POSConn, _
                                                                          dtTransactionDetail.Rows(0).Item("PaidStaffID"))
                ' Paid staff code and first name become empty strings when no staff row is found.
                If (dtPaidStaff.Rows.Count = 0) Then
                    szPaidStaffCode = ""
                    szPaidStaffName = ""
                Else
                    szPaidStaffCode = dtPaidStaff.Rows(0).Item("StaffCode")
                    szPaidStaffName = dtPaidStaff.Rows(0).Item("StaffFirstName")
                End If

                ' Stays empty, so no table name is passed to the customer block.
                Dim szTableName As String = ""

                If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("TransactionName")))) Then
                    szTransactionName = dtTransactionDetail.Rows(0).Item("TransactionName")
                Else
                    szTransactionName = ""
                End If
                ' NoCustomer is read without a DBNull check and is passed twice in the call below,
                ' filling both customer-count arguments with the same value.
                intNoCustomer = dtTransactionDetail.Rows(0).Item("NoCustomer")

                clsUtilData.WriteDataToLogFile("Prepare For TELROMEXRedeem : Insert Receipt No and Customer Name", "")
                ' Assigning Nothing to a DateTime gives its default value, Date.MinValue, so a
                ' missing BeginTime or EndTime reaches the insert as that value rather than as a
                ' null reference.
                If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("BeginTime")))) Then
                    dBeginTime = dtTransactionDetail.Rows(0).Item("BeginTime")
                Else
                    dBeginTime = Nothing
                End If
                If (Not (IsDBNull(dtTransactionDetail.Rows(0).Item("EndTime")))) Then
                    dEndTime = dtTransactionDetail.Rows(0).Item("EndTime")
                Else
                    dEndTime = Nothing
                End If
                Call POSPrintReceiptModule.InsertReceiptNoAndCustomerDetailIntoDataTable(clsVariable, _
                                                                                drPOS, _
                                                                                szPaidTime, _
                                                                                True, _
                                                                                transactionReceiptNo, _
                                                                                "", _
                                                                                "", _
                                                                                "", _
                                                                                "", _
                                                                                szPaidStaffCode, _
                                                                                szPaidStaffName, _
                                                                                dtTransactionDetail.Rows(0).Item("OpenStaffID"), _
                                                                                szTransactionName, _
                                                                                dtTransactionDetail.Rows(0).Item("MemberDiscountID"), _
                                                                                dtTransactionDetail.Rows(0).Item("StaffDiscountID"), _
                                                                                clsUtilData.POSCurrentInterface, _
                                                                                False, _
                                                                                szTableName, _
                                                                                intNoCustomer, _
                                                                                intNoCustomer, _
                                                                                -1, _
                                                                                "", _
                                                                                "", _
                                                                                dtTransactionDetail.Rows(0).Item("SaleMode"), _
                                                                                New DataTable, _
                                                                                New DataTable, _
                                                                                dBeginTime, _
                                                                                dEndTime, _
                                                                                False)
                ' An empty-text row with the same NewReceiptData(7, 5) arguments used between date
                ' groups in the deposit list, placed between the customer block and the redeem
                ' loyalty detail.
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

                '//////////////////////////////////////////////////////////////////////////////////////////////
                '//////////////////////////////////////////////////////////////////////////////////////////////
                '//////////////////////// Insert Redeem Loyalty
                clsUtilData.WriteDataToLogFile("Prepare For TELROMEXRedeem : Insert Redeem Loyalty Detail", "")
                ' The redeem detail is looked up again by transID and transComID and gets the same
                ' isFrontTable flag as the transaction read above.
                Call POSPrintReceiptModule.TELROMEX_InsertRedeemLoyaltyDetailIntoDataTable(clsVariable, _
                                                                                        transID, _
                                                                                        transComID, _
                                                                                        szPaidTime, _
                                                                                        isFrontTable)
            Catch ex As Exception
                ' MsgBox is modal, so the error row is written to the database only after the user
                ' dismisses the message.
                MsgBox(ex.Message)

                Call POSDBSQLFront.POSUtilSQL.InsertErrorDetail(.POSDBUtil, .POSConn, ex.ToString)
            End Try
        End With

    End Sub

#End Region

#Region "Save EReceipt Detail"

    ''' <summary>
    ''' ให้เก็บ Record การพิมพ์บิลลง Table เพื่อมา Report
    ''' </summary>
    Public Sub SavePrintReceiptDetailForEJournal(clsVariable As ClassGlobalVariable,
                                                 transID As Integer,
                                                 transComID As Integer,
                                                 receiptDocType As Integer,
                                                 paidTime As DateTime,
                                                 saleDate As DateTime,
                                                 shopID As Integer,
                                                 receiptNo As String,
                                                 transDetail As Data_TransactionDetail)
        ' The database server's clock, not the workstation's, is read once and formatted for
        ' MySQL; the same text goes to the detail save and the print-time save so both rows carry
        ' one timestamp.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                                clsVariable.POSConn))

        ' Deletion by transID and transComID runs before the save, so a repeat call for the same
        ' transaction starts from a cleared detail record instead of building on the earlier one.
        Call POSDBSQLFront.POSEJournalSQL.DeleteReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                    clsVariable.POSConn, _
                                                                                    transID, _
                                                                                    transComID)

        ' All amounts come from the in-memory transDetail.TransactionSummary rather than the
        ' database, and the shop is the shopID argument, while the print-time row below uses the
        ' terminal's clsUtilData.POSShopID instead.
        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                clsVariable.POSConn, _
                                                                                transID, _
                                                                                transComID, _
                                                                                shopID, _
                                                                                pRoMiSeUtil.FormatDateTimeForMySQL(paidTime), _
                                                                                pRoMiSeUtil.FormatDateForMySQL(saleDate), _
                                                                                receiptNo, _
                                                                                transDetail.TransactionSummary.fTotalProductAmount, _
                                                                                transDetail.TransactionSummary.fTotalRetailPrice, _
                                                                                transDetail.TransactionSummary.fDiscount_Summary, _
                                                                                transDetail.TransactionSummary.fTransactionVAT, _
                                                                                transDetail.TransactionSummary.TransactionProductVAT.fPriceExcludeVAT, _
                                                                                transDetail.TransactionSummary.ServiceCharge.fServiceChargeWithoutVAT, _
                                                                                transDetail.TransactionSummary.ServiceCharge.fServiceChargeExcludeVAT, _
                                                                                transDetail.TransactionSummary.fGrandTotalPrice, _
                                                                                receiptDocType, _
                                                                                szCurrentDateTime)
        ' The print-time row gets 0 and 0 in its two value slots; the reprint and void methods
        ' pass 1 with the reprint count and 2 with 0, and in every method the aggregation call
        ' receives the same pair as its print-time row.
        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptPrintTime(clsVariable.POSDBUtil, _
                                                                         clsVariable.POSConn, _
                                                                         transID, _
                                                                         transComID, _
                                                                         clsUtilData.POSShopID, _
                                                                         0, _
                                                                         0, _
                                                                         szCurrentDateTime)

        ' Called last, after both journal tables have been written, with the same 0 and 0 pair as
        ' the print-time row.
        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 0, 0)
    End Sub
    ''' <summary>
    ''' Overload for when no in-memory summary is available: every value is read back from the
    ''' stored transaction with isFrontTable False, and nothing is written if the transaction is not
    ''' found.
    ''' </summary>
    Public Sub SavePrintReceiptDetailForEJournal(clsVariable As ClassGlobalVariable,
                                                 transID As Integer,
                                                 transComID As Integer,
                                                 receiptNo As String)
        Dim dt As DataTable = POSDBSQLFront.POSManageTransaction.GetTransactionDetail(clsVariable.POSDBUtil, _
                                                                                        clsVariable.POSConn, _
                                                                                        transID, _
                                                                                        transComID, False)

        If (dt.Rows.Count = 0) Then Exit Sub

        ' The server time is fetched only after the transaction is known to exist.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                        clsVariable.POSConn))
        Dim dPaidTime As Date
        Dim fReceiptSalePrice As Decimal

        ' As in the first overload, the existing detail record for the transaction is deleted
        ' before the new one is saved.
        Call POSDBSQLFront.POSEJournalSQL.DeleteReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                    clsVariable.POSConn, _
                                                                                    transID, _
                                                                                    transComID)

        ' Paid time falls back to SaleDate when PaidTime is DBNull; SaleDate itself is read
        ' without a check.
        If (IsDBNull(dt.Rows(0).Item("PaidTime"))) Then
            dPaidTime = dt.Rows(0).Item("SaleDate")
        Else
            dPaidTime = dt.Rows(0).Item("PaidTime")
        End If

        ' ReceiptProductRetailPrice is preferred; if reading or converting it throws (the column
        ' is absent from the result, or its value is DBNull and cannot become a Decimal), the
        ' retail price is rebuilt from the other receipt columns.
        Try
            fReceiptSalePrice = dt.Rows(0).Item("ReceiptProductRetailPrice")
        Catch ex As Exception
            ' Sale price plus discount, minus the VAT-excluded amount, service charge and service
            ' charge VAT. Example: ReceiptSalePrice 100, ReceiptDiscount 10, TransactionExcludeVAT
            ' 80, ServiceCharge 5 and ServiceChargeVAT 0.35 give (100 + 10) - (80 + 5 + 0.35) =
            ' 24.65.
            fReceiptSalePrice = (dt.Rows(0).Item("ReceiptSalePrice") + dt.Rows(0).Item("ReceiptDiscount")) - (dt.Rows(0).Item("TransactionExcludeVAT") + dt.Rows(0).Item("ServiceCharge") + dt.Rows(0).Item("ServiceChargeVAT"))
        End Try

        ' Unlike the first overload, shop ID and document type come from the stored row, and the
        ' stored TransactionExcludeVAT, ServiceCharge and ServiceChargeVAT fill the three slots
        ' the first overload fills from fPriceExcludeVAT and the two service charge summary
        ' values.
        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                clsVariable.POSConn, _
                                                                                transID, _
                                                                                transComID, _
                                                                                dt.Rows(0).Item("ShopID"), _
                                                                                pRoMiSeUtil.FormatDateTimeForMySQL(dPaidTime), _
                                                                                pRoMiSeUtil.FormatDateForMySQL(dt.Rows(0).Item("SaleDate")), _
                                                                                receiptNo, _
                                                                                dt.Rows(0).Item("ReceiptTotalAmount"), _
                                                                                fReceiptSalePrice, _
                                                                                dt.Rows(0).Item("ReceiptDiscount"), _
                                                                                dt.Rows(0).Item("TransactionVAT"), _
                                                                                dt.Rows(0).Item("TransactionExcludeVAT"), _
                                                                                dt.Rows(0).Item("ServiceCharge"), _
                                                                                dt.Rows(0).Item("ServiceChargeVAT"), _
                                                                                dt.Rows(0).Item("ReceiptPayPrice"), _
                                                                                dt.Rows(0).Item("DocType"), _
                                                                                szCurrentDateTime)
        ' Print time and aggregation use the same 0 and 0 pair as the first overload.
        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptPrintTime(clsVariable.POSDBUtil, _
                                                                         clsVariable.POSConn, _
                                                                         transID, _
                                                                         transComID, _
                                                                         clsUtilData.POSShopID, _
                                                                         0, _
                                                                         0, _
                                                                         szCurrentDateTime)

        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 0, 0)
    End Sub

    ''' <summary>
    ''' Flags the transaction's journal detail with 1 and the server time when its receipt is
    ''' cancelled to create a full tax invoice. No detail is deleted or re-saved and no print-time
    ''' row is added; the aggregation call gets 5 and 0.
    ''' </summary>
    Public Sub SaveCancelReceiptForCreateFullTaxForEJournal(clsVariable As ClassGlobalVariable,
                                                            transID As Integer,
                                                            transComID As Integer)
        ' One server timestamp is shared by the update below, as in the other save methods.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                                clsVariable.POSConn))

        Call PrintReceiptMySQL.UpdateCancelForCreateFullTaxInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                        clsVariable.POSConn, _
                                                                                        transID, _
                                                                                        transComID, _
                                                                                        1, _
                                                                                        szCurrentDateTime)
        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 5, 0)
    End Sub

    ''' <summary>
    ''' Records a reprint: the detail row's reprint count is updated to noOfReprint, a print-time
    ''' row is added with 1 and that count, and the same pair goes to the aggregation call. Nothing
    ''' here increments the count, so the caller must pass the running total.
    ''' </summary>
    Public Sub SaveRePrintReceiptDetailForEJournal(clsVariable As ClassGlobalVariable,
                                                   transID As Integer,
                                                   transComID As Integer,
                                                   noOfReprint As Integer)
        ' The same server timestamp is used for the count update and the print-time row.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                                clsVariable.POSConn))

        Call POSDBSQLFront.POSEJournalSQL.UpdateNoOfReprintBillInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                           clsVariable.POSConn, _
                                                                                           transID, _
                                                                                           transComID, _
                                                                                           noOfReprint, _
                                                                                           szCurrentDateTime)

        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptPrintTime(clsVariable.POSDBUtil, _
                                                                         clsVariable.POSConn, _
                                                                         transID, _
                                                                         transComID, _
                                                                         clsUtilData.POSShopID, _
                                                                         1, _
                                                                         noOfReprint, _
                                                                         szCurrentDateTime)

        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 1, noOfReprint)
    End Sub

    ''' <summary>
    ''' Records a void: the detail row's void flag is updated with 1, a print-time row is added with
    ''' 2 and 0, and the aggregation call gets the same 2 and 0.
    ''' </summary>
    Public Sub SaveVoidPrintReceiptDetailForEJournal(clsVariable As ClassGlobalVariable,
                                                     transID As Integer,
                                                     transComID As Integer)

        ' One server timestamp is shared by the void update and the print-time row.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                                clsVariable.POSConn))

        Call POSDBSQLFront.POSEJournalSQL.UpdateVoidReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                       clsVariable.POSConn, _
                                                                                       transID, _
                                                                                       transComID, _
                                                                                       1, _
                                                                                       szCurrentDateTime)

        Call POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptPrintTime(clsVariable.POSDBUtil, _
                                                                         clsVariable.POSConn, _
                                                                         transID, _
                                                                         transComID, _
                                                                         clsUtilData.POSShopID, _
                                                                         2, _
                                                                         0, _
                                                                         szCurrentDateTime)

        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 2, 0)
    End Sub

    ''' <summary>
    ''' Marks the detail row with 1 and the server time for a TELROMEX redeem receipt, then calls
    ''' the aggregation with 6 and 0; like the full-tax cancel, it writes no print-time row.
    ''' </summary>
    Public Sub SaveTELROMEXRedeemReceiptEJournal(clsVariable As ClassGlobalVariable,
                                            transID As Integer,
                                            transComID As Integer)

        ' Server time is read here so the flag update below is stamped with the database clock.
        Dim szCurrentDateTime As String = pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, _
                                                                                                                                clsVariable.POSConn))

        Call POSDBSQLFront.POSEJournalSQL.UpdateHasTELROMEXRedeemReceiptInEReceiptTransactionDetail(clsVariable.POSDBUtil, _
                                                                                               clsVariable.POSConn, _
                                                                                               transID, _
                                                                                               transComID, _
                                                                                               1, _
                                                                                               szCurrentDateTime)

        Call SaveAllDataPrintReceiptDetailForEJournal(clsVariable, transID, transComID, 6, 0)
    End Sub

#End Region

End Module
