' Builds and prints the POS till's receipts: sale receipts, bill details, cancel and void slips,
' reprints, queue and reference tickets, coupons, and replays of stored e-journal receipts. Each
' public method follows the same order. It first loads customer data into the shared clsVariable
' and prepares receipt lines into the module-level arrayPOSReceiptData list. It then calls
' PrintTransactionReceipt once per copy and finally saves an e-journal record when program
' property 73 reads 1. Most transaction paths do nothing unless shop property PrintFunction is 0.
Imports System.Data.SqlClient

Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSDBSQLFront.POSManageTransaction
Imports PrintUtilNET.PrintUtilNET

Imports FrontUtil.clsUtilData
Imports POSTypeClass
Imports POSDBSQLFront.POSUtilSQL
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSPrintReceiptModule.PrintReceiptMySQL

Public Class POSReceipt

  ''' <summary>
  ''' Holds the database utility, the open connection and the current customer data that every
  ''' prepare and print helper receives; each transaction path overwrites POSCustomerData before
  ''' preparing lines.
  ''' </summary>
  Private clsVariable As ClassGlobalVariable

  ''' <summary>
  ''' Wraps the given utility and connection for all later calls. The shared receipt list is
  ''' replaced with an empty one, so constructing another instance also clears lines prepared
  ''' through an earlier one.
  ''' </summary>
  Sub New(dbUtil As CDBUtil, conn As MySqlConnection)
    clsVariable = New ClassGlobalVariable(dbUtil, conn)
    POSPrintReceiptModule.arrayPOSReceiptData = New List(Of POSTypeClass.PrintReceiptOrder_Data)
  End Sub

  ''' <summary>
  ''' Prints the receipt for a paid transaction. The normal receipt is printed noCopy times and
  ''' journalled, then any loyalty-redeem receipt, then any short-form receipt. Returns True
  ''' whenever it completes.
  ''' </summary>
  Public Function PrintTransactionRceipt(transDetail As Data_TransactionDetail, noCopy As Integer, paymentDetail As POSTypeClass.Data_PaymentResult, tableNo As String, noCustomer As Integer, transSaleDate As Date, langIDForProductName As Integer, receiptCopyPrinterName As String(), ByVal transDetailFrorSaveData As Data_TransactionDetail) As Boolean
    Dim i As Integer
    Dim printerForSplitPayment As String = ""

    '//Check cash payment is "Other Receipt Printer", then print to another receipt printer
    For i = 0 To paymentDetail.arrayTransactionPayment.Count - 1
      ' The first payment with a non-zero OtherReceiptPrinterID decides the printer for every
      ' receipt below. Later payments are ignored. With no such payment the empty string is kept
      ' and the default printer is used.
      If paymentDetail.arrayTransactionPayment(i).OtherReceiptPrinterID <> 0 Then
        printerForSplitPayment = GetAndCheckValidForOtherReceiptPrinter(clsVariable, paymentDetail.arrayTransactionPayment(i).OtherReceiptPrinterID)
        Exit For
      End If
    Next

    ' Loyalty redemption is looked up only when the loyalty feature is on, so the redeem receipt
    ' below cannot print otherwise.
    Dim bolHasRedeemLoyalty As Boolean
    If POSPTTProperty.HasLoyaltyFeature Then
      bolHasRedeemLoyalty = PTT_TransactionHasRedeemLoyalty(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
    Else
      bolHasRedeemLoyalty = False
    End If

    ' The True flag here differs from the False passed by the reprint and void paths.
    clsVariable.POSCustomerData = SetCustomerDetailData(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True)

    ' With any other PrintFunction value nothing is printed or journalled, yet the method still
    ' returns True.
    If POSShopProperty("PrintFunction") = 0 Then
      Select Case POSPrintShortReceiptType
        ' The normal receipt prints for both of these modes, so only OnlyPrintShortReceipt skips
        ' it. Example: with PrintNormalReceiptAndShortReceipt and noCopy 2, the output is normal,
        ' normal copy, then one short receipt.
        Case PrintShortReceiptType.NoPrintReceipt, PrintShortReceiptType.PrintNormalReceiptAndShortReceipt
          '//Prepare data for print receipt
          PrepareDataForPrintReceipt(clsVariable, transDetail, paymentDetail.szReceiptNo, tableNo, noCustomer, -1, "", "", paymentDetail.arrayTransactionPayment, transSaleDate, True, paymentDetail.iNoPrintWirelessAccount, langIDForProductName, New Data_POSAuthorize())

          ' Copy 0 is the original. From copy 1 on, the copy flag is set and a copy-number line is
          ' inserted or updated at the top of the prepared lines. For noCopy 3, the line reads
          ' copy 1 and then copy 2.
          For i = 0 To noCopy - 1
            If i >= 1 Then
              bolIsPrintCopy = True
              InsertOrUpdateReceiptCopyNoAtFirstLineIntoDataTable(i)
            End If
            '//Start print the normal receipt to receipt printer
            PrintTransactionReceipt(clsVariable, printerForSplitPayment, receiptCopyPrinterName, False)
          Next
          ' The flag and the copy line are cleared after the loop, so later prints and the
          ' e-journal save below see the receipt without copy markings. With noCopy 0 or 1 no copy
          ' line was ever added, so none is removed.
          bolIsPrintCopy = False
          If noCopy > 1 Then RemoveReceiptCopyNoAtFirstLineIntoDataTable()
          ' The e-journal save sits inside this Case, so it is skipped in OnlyPrintShortReceipt
          ' mode.
          If GetProgramPropertyValue(POSProgramPropertyList, 73, 0) = 1 Then
            '//Save receipt detail into DB For EJournal
            SavePrintReceiptDetailForEJournal(clsVariable, transDetail.TransactionID, transDetail.ComputerID, paymentDetail.iReceptDocType, paymentDetail.dPaidTime, transSaleDate, POSShopID, paymentDetail.szReceiptNo, transDetailFrorSaveData)
          End If

      End Select

      ' The redeem receipt replaces the prepared lines, so it must come after the normal receipt
      ' has printed and been saved.
      If bolHasRedeemLoyalty Then
        '//Print PTT redeem loyalty bill receipt
        PrepareDataForTELROMEXRedeemLoyaltyReceipt(clsVariable, transDetail.TransactionID, transDetail.ComputerID, paymentDetail.szReceiptNo, True, PreparePrintReceiptFunction.ReprintType.ReprintReceipt)

        ' The redeem receipt uses the same copy count and alternate printer as the normal receipt,
        ' but it carries no copy-number line.
        For i = 0 To noCopy - 1
          '//Start Print PTT redeem to receipt printer
          PrintTransactionReceipt(clsVariable, printerForSplitPayment, receiptCopyPrinterName, False)
        Next

        '//Save print PTT redeem loyalty receipt detail into DB For EJournal
        If GetProgramPropertyValue(POSProgramPropertyList, 73, 0) = 1 Then
          ' This save runs under the same property 73 check as the normal receipt's save.
          SaveTELROMEXRedeemReceiptEJournal(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
        End If
      End If

      ' The short-form receipt prints once, whatever noCopy is.
      Select Case POSPrintShortReceiptType
        Case PrintShortReceiptType.PrintNormalReceiptAndShortReceipt, PrintShortReceiptType.OnlyPrintShortReceipt
          '//Prepare data for print Short form receipt
          PrepareDataForPrintShortFormReceipt(clsVariable, transDetail, paymentDetail.szReceiptNo, tableNo, noCustomer, paymentDetail.arrayTransactionPayment, transSaleDate)

          '//Start print the short form receipt to receipt printer
          PrintTransactionReceipt(clsVariable, printerForSplitPayment, receiptCopyPrinterName, False)

      End Select

    End If

    Return True
  End Function

  ''' <summary>
  ''' Prepares the bill and sends it to the printer.
  ''' </summary>
  Public Function PrintBillDetail(transDetail As Data_TransactionDetail, noCopy As Integer, tableNo As String, noCustomer As Integer, noPrintBillDetail As Integer, printStaffCode As String, printStaffFirstName As String, transSaleDate As Date, langIDForProductName As Integer) As Boolean
    Return PrintBillDetailProcess(transDetail, noCopy, tableNo, noCustomer, noPrintBillDetail, printStaffCode, printStaffFirstName, transSaleDate, langIDForProductName, True)
  End Function

  ''' <summary>
  ''' Prepares the same bill lines without printing and hands back the shared receipt list, so a
  ''' caller can render the bill itself. On failure an empty list is returned instead.
  ''' </summary>
  Public Function RetreivePrintBillDetailList(transDetail As Data_TransactionDetail, noCopy As Integer, tableNo As String, noCustomer As Integer, noPrintBillDetail As Integer, printStaffCode As String, printStaffFirstName As String, transSaleDate As Date, langIDForProductName As Integer, ByRef printBillDetailList As List(Of POSTypeClass.PrintReceiptOrder_Data)) As Boolean
    If PrintBillDetailProcess(transDetail, noCopy, tableNo, noCustomer, noPrintBillDetail, printStaffCode, printStaffFirstName, transSaleDate, langIDForProductName, False) = False Then
      printBillDetailList = New List(Of POSTypeClass.PrintReceiptOrder_Data)
      Return False
    Else
      printBillDetailList = arrayPOSReceiptData
      Return True
    End If
  End Function

  ''' <summary>
  ''' Shared body of the bill-detail methods. isPrintToPrinter chooses between printing the prepared
  ''' lines and only leaving them in arrayPOSReceiptData. No payments are passed to the prepare
  ''' step, so the bill shows items without settlement.
  ''' </summary>
  Private Function PrintBillDetailProcess(transDetail As Data_TransactionDetail, noCopy As Integer, tableNo As String, noCustomer As Integer, noPrintBillDetail As Integer, printStaffCode As String, printStaffFirstName As String, transSaleDate As Date, langIDForProductName As Integer, isPrintToPrinter As Boolean) As Boolean
    Dim i As Integer

    ' Customer data must be loaded before preparing, because the prepare step reads it from
    ' clsVariable.
    clsVariable.POSCustomerData = SetCustomerDetailData(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True)

    If POSShopProperty("PrintFunction") = 0 Then
      Dim szReceiptNo As String
      '//Create Receipt No For SyreBex Print Bill
      If POSMainSystemCompany = POSTypeClass.MainSystemForCompany.SyreBex Then
        ' The close computer ID is set only when noPrintBillDetail is 0 or 1, so repeated bill
        ' prints of the same transaction leave it unchanged.
        If noPrintBillDetail <= 1 Then SetCloseComputerIDForSyreBexPrintBillDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True, POSComputerID)

        ' The receipt header insert runs in a serializable transaction, so concurrent tills cannot
        ' take the same receipt number.
        Dim mysqlTran As MySqlTransaction = clsVariable.POSConn.BeginTransaction(IsolationLevel.Serializable)
        Try
          ' The returned header number becomes the receipt number printed on the bill.
          szReceiptNo = POSDBSQLFront.POSManageTransaction.InsertReceiptHeader(clsVariable.POSDBUtil, clsVariable.POSConn, mysqlTran, transDetail.TransactionID, transDetail.ComputerID, POSDisplayYear, CInt(POSMainProperty("FrontSystemType")), CInt(POSMainProperty("AutoCloseTransactionAfterPaid")), POSShopID, 8, pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, 29, 0), True)
          mysqlTran.Commit()
        Catch ex As Exception
          ' On any failure the insert is rolled back and the bill still prints, without a receipt
          ' number.
          mysqlTran.Rollback()
          szReceiptNo = ""
        End Try
      Else
        ' Other company settings always print bills with no receipt number.
        szReceiptNo = ""
      End If

      '//Prepare data for print receipt
      PrepareDataForPrintReceipt(clsVariable, transDetail, szReceiptNo, tableNo, noCustomer, noPrintBillDetail, printStaffCode, printStaffFirstName, New List(Of PaymentDetail_Data), transSaleDate, False, 0, langIDForProductName, New Data_POSAuthorize())

      ' In the retrieve-only mode nothing is printed, and arrayPOSReceiptData keeps the prepared
      ' lines for RetreivePrintBillDetailList.
      If isPrintToPrinter = True Then
        For i = 0 To noCopy - 1
          '//Start print the normal receipt to receipt printer
          PrintTransactionReceipt(clsVariable, "", False)
        Next
      End If

    End If

    Return True
  End Function

  ''' <summary>
  ''' Prints a cancel-bill slip. The authorizing staff code and first name fill the slots that the
  ''' bill path uses for the printing staff, and the whole authorization record is passed on to the
  ''' prepare step.
  ''' </summary>
  Public Function PrintCancelBillDetail(transDetail As Data_TransactionDetail, noCopy As Integer, tableNo As String, noCustomer As Integer, noPrintBillDetail As Integer, authoCancelData As Data_POSAuthorize, transSaleDate As Date, langIDForProductName As Integer) As Boolean
    Dim i As Integer

    clsVariable.POSCustomerData = SetCustomerDetailData(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True)

    If POSShopProperty("PrintFunction") = 0 Then
      '//Prepare data for print receipt
      PrepareDataForPrintReceipt(clsVariable, transDetail, "", tableNo, noCustomer, noPrintBillDetail, authoCancelData.AuthorizeStaffCode, authoCancelData.AuthorizeStaffFirstName, New List(Of PaymentDetail_Data), transSaleDate, False, 0, langIDForProductName, authoCancelData)

      For i = 0 To noCopy - 1
        '//Start print the cancel bill request receipt to receipt printer
        PrintTransactionReceipt(clsVariable, "", False)
      Next

    End If

    Return True
  End Function

  ''' <summary>
  ''' Reprints using the all-transaction mode. Under that mode no e-journal record is written.
  ''' </summary>
  Public Function RePrintReceiptForAllTransaction(transID As Integer, transComID As Integer, transReceiptNumber As String, reprintSaleMode As Integer, noCopy As Integer, langIDForProductName As Integer) As Boolean
    Return RePrintBillReceipt(transID, transComID, transReceiptNumber, reprintSaleMode, noCopy, langIDForProductName, PreparePrintReceiptFunction.ReprintType.ReprintAllTransaction)
  End Function

  ''' <summary>
  ''' Reprints a single receipt and records the reprint in the e-journal.
  ''' </summary>
  Public Function RePrintTransactionReceipt(transID As Integer, transComID As Integer, transReceiptNumber As String, reprintSaleMode As Integer, noCopy As Integer, langIDForProductName As Integer) As Boolean
    Return RePrintBillReceipt(transID, transComID, transReceiptNumber, reprintSaleMode, noCopy, langIDForProductName, PreparePrintReceiptFunction.ReprintType.ReprintReceipt)
  End Function

  ''' <summary>
  ''' Shared body of reprint and e-journal recreation. rType decides three things: whether the lines
  ''' go to the printer, which e-journal save runs, and how the prepare step builds the lines.
  ''' </summary>
  Private Function RePrintBillReceipt(transID As Integer, transComID As Integer, transReceiptNumber As String, reprintSaleMode As Integer, noCopy As Integer, langIDForProductName As Integer, rType As PreparePrintReceiptFunction.ReprintType) As Boolean
    Dim i As Integer
    Dim otherReceiptPrinterID As Integer
    ' Filled by the prepare step and passed to the reprint e-journal save. It stays 0 when
    ' PrintFunction is not 0, because the prepare step is then skipped.
    Dim noOfRePrintBill As Integer
    '//Reprint PTT Redeem Bill
    Dim bolHasRedeemLoyalty As Boolean

    If POSPTTProperty.HasLoyaltyFeature Then
      bolHasRedeemLoyalty = PTT_TransactionHasRedeemLoyalty(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
    Else
      bolHasRedeemLoyalty = False
    End If


    ' Reprints pass False here, unlike the first-print paths, which pass True.
    clsVariable.POSCustomerData = SetCustomerDetailData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)

    If POSShopProperty("PrintFunction") = 0 Then
      Dim printerForSplitPayment As String = ""

      '//Prepare data for reprint receipt
      PrepareDataForRePrintReceipt(clsVariable, transID, transComID, transReceiptNumber, reprintSaleMode, rType, langIDForProductName, noOfRePrintBill, otherReceiptPrinterID)
      ' The printer ID returned by the prepare step decides whether an alternate printer is
      ' used. Zero means the default.
      If otherReceiptPrinterID <> 0 Then
        '//Check cash payment is "Other Receipt Printer", then print to another receipt printer
        printerForSplitPayment = GetAndCheckValidForOtherReceiptPrinter(clsVariable, otherReceiptPrinterID)
      Else
        printerForSplitPayment = ""
      End If

      ' ReCreateEJournalOnly prepares the lines but prints nothing, so the journal can be rebuilt
      ' from them below.
      If rType <> PreparePrintReceiptFunction.ReprintType.ReCreateEJournalOnly Then
        For i = 0 To noCopy - 1
          '//Start Re-print the receipt to receipt printer
          PrintTransactionReceipt(clsVariable, printerForSplitPayment, False)
        Next
      End If
    End If

    '//Print receipt into EJournal
    If GetProgramPropertyValue(POSProgramPropertyList, 73, 0) = 1 Then
      '//Save print reprint detail into DB For EJournal
      Select Case rType
        ' Records the reprint using the count that the prepare step returned.
        Case PreparePrintReceiptFunction.ReprintType.ReprintReceipt
          SaveRePrintReceiptDetailForEJournal(clsVariable, transID, transComID, noOfRePrintBill)

        ' The all-transaction reprint writes no journal record.
        Case PreparePrintReceiptFunction.ReprintType.ReprintAllTransaction


        ' Saves the prepared lines as an ordinary receipt journal entry, keyed by the given
        ' receipt number.
        Case PreparePrintReceiptFunction.ReprintType.ReCreateEJournalOnly
          SavePrintReceiptDetailForEJournal(clsVariable, transID, transComID, transReceiptNumber)

      End Select
    End If

    ' This block lies outside the PrintFunction and rType checks, so the redeem receipt prints for
    ' every reprint type, on the default printer, noCopy times.
    If bolHasRedeemLoyalty = True Then
      '//Print PTT redeem loyalty bill receipt
      PrepareDataForTELROMEXRedeemLoyaltyReceipt(clsVariable, transID, transComID, transReceiptNumber, False, PreparePrintReceiptFunction.ReprintType.ReprintReceipt)
      For i = 0 To noCopy - 1
        '//Start print the re-bill receipt to receipt printer
        PrintTransactionReceipt(clsVariable, "", False)
      Next
    End If

    Return True
  End Function

  ''' <summary>
  ''' Rebuilds the e-journal entry for a receipt through the reprint path without printing it;
  ''' noCopy only affects the redeem receipt, if there is one.
  ''' </summary>
  Public Function ReCreateEJournalFromReceipt(transID As Integer, transComID As Integer, transReceiptNumber As String, reprintSaleMode As Integer, noCopy As Integer, langIDForProductName As Integer) As Boolean
    Return RePrintBillReceipt(transID, transComID, transReceiptNumber, reprintSaleMode, noCopy, langIDForProductName, PreparePrintReceiptFunction.ReprintType.ReCreateEJournalOnly)
  End Function

  ''' <summary>
  ''' Prints a void slip, always exactly one copy, then journals it and prints any void redeem
  ''' receipt. The void details are prepared through the reprint routine in PrintVoidTransaction
  ''' mode.
  ''' </summary>
  Public Function PrintVoidTransactionReceipt(transID As Integer, transComID As Integer, transReceiptNumber As String, printVoidSaleMode As Integer, langIDForProductName As Integer) As Boolean
    Dim noOfRePrintBill As Integer
    Dim otherReceiptPrinterID As Integer
    '//Reprint PTT Redeem Bill
    Dim bolHasRedeemLoyalty As Boolean

    If POSPTTProperty.HasLoyaltyFeature Then
      bolHasRedeemLoyalty = PTT_TransactionHasRedeemLoyalty(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
    Else
      bolHasRedeemLoyalty = False
    End If

    clsVariable.POSCustomerData = SetCustomerDetailData(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)

    If POSShopProperty("PrintFunction") = 0 Then
      '//Prepare data for Print Void receipt
      PrepareDataForRePrintReceipt(clsVariable, transID, transComID, transReceiptNumber, printVoidSaleMode, PreparePrintReceiptFunction.ReprintType.PrintVoidTransaction, langIDForProductName, noOfRePrintBill, otherReceiptPrinterID)

      Dim printerForSplitPayment As String = ""

      If otherReceiptPrinterID <> 0 Then
        '//Check cash payment is "Other Receipt Printer", then print to another receipt printer
        printerForSplitPayment = GetAndCheckValidForOtherReceiptPrinter(clsVariable, otherReceiptPrinterID)
      Else
        printerForSplitPayment = ""
      End If

      '//Start print the Void bill receipt
      PrintTransactionReceipt(clsVariable, printerForSplitPayment, False)

    End If

    '//Print void detail receipt into EJournal
    If GetProgramPropertyValue(POSProgramPropertyList, 73, 0) = 1 Then
      '//Save reprint detail into DB For EJournal
      SaveVoidPrintReceiptDetailForEJournal(clsVariable, transID, transComID)
    End If

    If bolHasRedeemLoyalty = True Then
      ' Writes progress notes to the error log around the void redeem step. The second note
      ' records how many lines the prepare step produced.
      InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, "Prepare Data From Print Void Redeem")
      '//Print Void PTT redeem loyalty bill receipt
      PrepareDataForTELROMEXRedeemLoyaltyReceipt(clsVariable, transID, transComID, transReceiptNumber, False, PreparePrintReceiptFunction.ReprintType.PrintVoidTransaction)
      InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, "Print Void Redeem (Line = " & arrayPOSReceiptData.Count & ")")
      '//Start print the Void bill receipt
      PrintTransactionReceipt(clsVariable, "", False)
    End If

    Return True

  End Function

  ''' <summary>
  ''' Prints a cancel receipt issued before a new full-tax receipt. The sale mode comes from the
  ''' transaction's first detail row, so the transaction must return at least one row. The language
  ''' is the global receipt setting rather than a parameter.
  ''' </summary>
  Public Function PrintCancelReceiptForCreateNewFullTax(transID As Integer, transComID As Integer, transReceiptNumber As String, printReceiptToPrinter As Boolean) As Boolean
    Dim dtt As DataTable

    dtt = GetTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
    Dim noOfRePrintBill As Integer
    Dim otherReceiptPrinterID As Integer
    Dim printerForSplitPayment As String = ""

    If POSShopProperty("PrintFunction") = 0 Then
      '//Prepare data for Print Cancel Receipt for create new full tax
      PrepareDataForRePrintReceipt(clsVariable, transID, transComID, transReceiptNumber, dtt.Rows(0).Item("SaleMode"), PreparePrintReceiptFunction.ReprintType.CancelReceiptForNewFullTax, POSPrintProductNameLangIDInReceipt, noOfRePrintBill, otherReceiptPrinterID)

      ' When printReceiptToPrinter is False the lines are prepared but not printed; the e-journal
      ' save below still runs.
      If printReceiptToPrinter = True Then
        If otherReceiptPrinterID <> 0 Then
          '//Check cash payment is "Other Receipt Printer", then print to another receipt printer
          printerForSplitPayment = GetAndCheckValidForOtherReceiptPrinter(clsVariable, otherReceiptPrinterID)
        Else
          printerForSplitPayment = ""
        End If

        '//Start print the cancel receipt
        PrintTransactionReceipt(clsVariable, printerForSplitPayment, False)
      End If

    End If

    '//Print receipt into EJournal
    If GetProgramPropertyValue(POSProgramPropertyList, 73, 0) = 1 Then
      '//Save cancel receipt detail into DB For EJournal
      SaveCancelReceiptForCreateFullTaxForEJournal(clsVariable, transID, transComID)
    End If

    Return True

  End Function

  ''' <summary>
  ''' Prints queue tickets for a customer. The e-journal flag is cleared first, so a value left by
  ''' earlier use does not carry into this print.
  ''' </summary>
  Public Function PrintQueueCustomerRceipt(queueID As Integer, shopID As Integer, noCopy As Integer, fromFronTable As Boolean) As Boolean
    bolPrintFromEJournal = False
    PrepareDataForPrintQueueCustomer(clsVariable, queueID, shopID, fromFronTable)
    Dim i As Integer
    For i = 0 To noCopy - 1
      '//Start print the queue receipt
      PrintTransactionReceipt(clsVariable, "", False)
    Next
    Return True
  End Function

  ''' <summary>
  ''' Prints the transaction reference number noCopy times, clearing the e-journal flag first, as
  ''' the queue ticket does.
  ''' </summary>
  Public Function PrintTransactionReferenceNo(transID As Integer, transComID As Integer, noCopy As Integer, fromFronTable As Boolean) As Boolean
    bolPrintFromEJournal = False
    PrepareDataForPrintTransactionReferenceNo(clsVariable, transID, transComID, fromFronTable)
    Dim i As Integer
    For i = 0 To noCopy - 1
      '//Start print the reference no receipt
      PrintTransactionReceipt(clsVariable, "", False)
    Next
    Return True
  End Function

  ''' <summary>
  ''' Prints the deposit list in one copy after clearing the e-journal flag.
  ''' </summary>
  Public Function PrintDepositProductList(depositProductList As List(Of Data_DepositProductDetailByDate)) As Boolean
    bolPrintFromEJournal = False
    PrepareDataForPrintDepositListByProduct(clsVariable, depositProductList)
    PrintTransactionReceipt(clsVariable, "", False)
    Return True
  End Function

  '//Print coupon barcode
  Public Function PrintCouponBarCodeToPrinter(headerList As List(Of String), couponNo As String, footerList As List(Of String)) As Boolean
    ' Loads the coupon header, number and footer into the receipt data and prints it once; the
    ' e-journal flag is left as it is.
    InsertCouponCodeIntoDataTable(clsVariable, headerList, couponNo, footerList)
    '//Start prepare print the barcode
    PrintTransactionReceipt(clsVariable, "", False)
    Return True
  End Function

  '//Print Order Ref For WebAPI
  Public Function PrintOrderRefForWebAPIToPrinter(tableID As Integer, shopID As Integer, orderRefNo As String) As Boolean
    ' The order reference for the table and shop is loaded into the receipt data and printed once.
    InsertRequestOrderRefForWebAPIIntoDataTable(clsVariable, tableID, shopID, orderRefNo)
    PrintTransactionReceipt(clsVariable, "", False)
    Return True
  End Function

  '//Print CRM Activate Member detail into receipt printer
  Public Function PrintCRMActivateMemberPrinter(crmActivateMember As CRMActivateMember_Data) As Boolean
    ' Prints the activated member's details once.
    InsertCRMActivateMemberIntoDataTable(clsVariable, crmActivateMember)
    PrintTransactionReceipt(clsVariable, "", False)
    Return True
  End Function

  Public Function PrintDataListToReceiptPrinter(printerName As String, isOPOS As Boolean, printDataList As List(Of POSTypeClass.PrintDataListToPrinter_Data), paperWidth As Integer, ByRef errorText As String) As Boolean
    ' Sends caller-built lines straight to the named printer, with no preparation or customer
    ' lookup; any error text comes back through errorText.
    Return POSPrintReceiptModule.PrintDataListToPrinter(printerName, isOPOS, printDataList, paperWidth, errorText)
  End Function

  ''' <summary>
  ''' Replays stored e-journal receipts, passing True to the print step in place of the False used
  ''' elsewhere.
  ''' </summary>
  Public Function PrintTransactionFromEJournal(transID As Integer, transComID As Integer, printReceiptType As Integer, printNo As Integer, logoFilePath As String, noCopy As Integer) As Boolean
    '//Logo for ejournal
    logoPathForEJournal = logoFilePath

    ' One receipt print is returned per list, for the given receipt type and print number.
    Dim receiptDataList() As List(Of POSTypeClass.PrintReceiptOrder_Data) = RetrieveDataFromEJournalToArrayList(clsVariable, transID, transComID, printReceiptType, printNo)

    Dim copyNo As Integer, i As Integer
    ' The copy loop is outside the receipt loop. With noCopy 2 and stored receipts A, B and C, the
    ' order is A, B, C, A, B, C.
    For copyNo = 0 To noCopy - 1
      For i = 0 To receiptDataList.Length - 1
        ' Each stored list replaces the shared receipt list before printing, so the lines last
        ' printed stay there after the method returns.
        arrayPOSReceiptData = receiptDataList(i)
        '//Start print the ejournal receipt to receipt printer
        PrintTransactionReceipt(clsVariable, "", True)
      Next
    Next

    Return True
  End Function

End Class
