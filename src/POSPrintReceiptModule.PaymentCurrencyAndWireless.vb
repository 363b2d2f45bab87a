' Builds the payment, currency, masking and wireless-voucher parts of a printed receipt by
' appending rows to the shared module-level list arrayPOSReceiptData, so the order of calls is the
' order of lines on the receipt. InsertPayByCashForCurrencyInfoDataTable prints cash payments and
' change, and fills two parallel arrays that InsertCurrencyExchangeRateInformationIntoDataTable
' then reads, so it must run first with the same payment list. Card and member codes are masked
' before printing. The wireless routine reads hotspot accounts, prints one block per account and
' links them to the transaction in a serializable database transaction.
Imports System.Data
Imports System.Data.SqlClient
Imports POSTypeClass

Imports POSDBSQLFront.POSUtilSQL
Imports POSDBSQLFront.POSReportSQL

Imports POSDBSQLFront.PrintReceiptSQL

Imports FrontUtil
Imports FrontUtil.POSLanguageFunction
Imports FrontUtil.clsUtilData


Imports PrintUtilNET.PritUtilNET
Imports POSOPOSPrintUtil.ReceiptPrintUtil

Imports pRoMiSeUtil
Imports pRoMiSeUtil.pRoMiSeUtil
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Text

Imports POSAuthorizeAndMessageModule

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Appends the short-form payment summary. For deposit sales it first adds deposit and
    ''' outstanding lines. It then adds total paid, amount received and change, each in
    ''' main-currency price format.
    ''' </summary>
    Friend Sub InsertShortFormReceiptPaymentDetail(ByVal clsVariable As ClassGlobalVariable, ByVal arrayPayment As List(Of PrintPaymentDetail_Data), ByVal cashChange As Decimal, ByVal saleMode As Integer, ByVal dtDepositDetail As DataTable)

        Dim customerDepositPrice As Decimal
        Dim salePriceTotal As Decimal

        ' The deposit block appears only in deposit sale mode. An empty deposit table prints 0 for
        ' both the deposit and the outstanding amount.
        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            If dtDepositDetail.Rows.Count = 0 Then
                customerDepositPrice = 0
                salePriceTotal = 0
            Else
                ' Only the first row is read. Outstanding is SalePrice minus DepositPrice, so a
                ' sale of 1,000 with a 300 deposit prints 700.
                salePriceTotal = dtDepositDetail.Rows(0).Item("SalePrice")
                customerDepositPrice = dtDepositDetail.Rows(0).Item("DepositPrice")
            End If

            '--- Insert & Skip Text Line On Receipt ----
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))

            '-- Insert Customer Deposit Price ---
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData( _
            5, _
            5, _
            POSLanguageFunction.GetLanguageText(24, 64, "มัดจำล่วงหน้า"), _
            "", _
            Format(customerDepositPrice, clsUtilData.StringFormat_Price)))

            '-- Insert Customer Outstanding Price ---
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData( _
            5, _
            5, _
            POSLanguageFunction.GetLanguageText(24, 65, "ค้างชำระ"), _
            "", _
            Format(salePriceTotal - customerDepositPrice, clsUtilData.StringFormat_Price)))

            '--- Insert & Skip Text Line On Receipt ----
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

        End If

        ' Sums Amount over every payment regardless of type. An empty list gives 0.
        Dim totalPayment As Decimal = 0
        Dim indexList As Integer
        Dim payment As PrintPaymentDetail_Data
        Dim strPrice As String
        Dim strData As String

        For indexList = 0 To arrayPayment.Count - 1

            payment = arrayPayment(indexList)

            totalPayment += payment.Amount
        Next

        '-- Insert Total Payment ---
        strData = POSLanguageFunction.GetLanguageText(24, 128, "ยอดเงิน") & " : "
        strPrice = Format(totalPayment, clsUtilData.StringFormat_Price)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData( _
        5, _
        7, _
        strData, _
        "", _
        strPrice))

        '-- Insert Received Amount ---
        strData = POSLanguageFunction.GetLanguageText(24, 129, "รับมา") & " : "
        ' Received is the payment total plus change. For example, payments of 80 and 20 with
        ' change 5 print a total of 100 and a received amount of 105.
        strPrice = Format(totalPayment + cashChange, clsUtilData.StringFormat_Price)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData( _
        5, _
        7, _
        strData, _
        "", _
        strPrice))

        '-- Insert Cash Change ---
        strData = POSLanguageFunction.GetLanguageText(24, 130, "Change") & " :"
        strPrice = Format(cashChange, clsUtilData.StringFormat_Price)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData( _
        5, _
        7, _
        strData, _
        "", _
        strPrice))

        '--- Insert & Skip Text Line On Receipt ----
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

    End Sub

    ''' <summary>
    ''' Prints one "Pay Cash" line for each payment with PayTypeID 1, followed by change lines that
    ''' may be split by currency. Foreign-currency cash payments are also recorded in
    ''' payByCurrencyName and indexForPayByCurrencyID for the exchange-rate section.
    ''' </summary>
    Friend Sub InsertPayByCashForCurrencyInfoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal shopID As Integer, ByVal saleDate As Date, ByVal arrayPayment As List(Of PrintPaymentDetail_Data), ByVal cashChange As Decimal, ByVal indexForLastPayByCash As Integer, ByVal isOPOSPrinting As Boolean, _
                                                   ByVal isPrintOtherReceiptType As Integer, ByRef indexForPayByCurrencyID() As Integer, ByRef payByCurrencyName() As String)

        ' Both ByRef arrays start empty, so the caller gets zero-length arrays when no foreign
        ' cash was paid, and never leftover entries.
        indexForPayByCurrencyID = New Integer() {}
        payByCurrencyName = New String() {}

        '----- Insert PayByCash Data ----
        Dim currencyID As Integer = 0

        Dim priceInCurrency As Decimal
        Dim dtCurrencyDetail As DataTable
        Dim currencyName As String, printPrice As String
        Dim indexList As Integer

        Dim listCashChange As List(Of Data_CashChangeByCurrency)
        Dim dataCashChange As Data_CashChangeByCurrency
        Dim listText As String
        Dim payment As PrintPaymentDetail_Data

        For indexList = 0 To arrayPayment.Count - 1

            payment = arrayPayment(indexList)

            ' Payments with any other PayTypeID add no line here and leave currencyID unchanged.
            If payment.PayTypeID = 1 Then

                ' A non-zero FromCurrencyID marks cash tendered in a foreign currency. Otherwise
                ' the shop's main currency for the sale date is used.
                If payment.FromCurrencyID <> 0 Then

                    dtCurrencyDetail = GetCurrencyDetail(clsVariable.POSDBUtil, clsVariable.POSConn, payment.FromCurrencyID)
                    If dtCurrencyDetail.Rows.Count = 0 Then
                        currencyName = ""
                    Else

                        ' Replaces a null name in the returned table row itself before reading it.
                        If IsDBNull(dtCurrencyDetail.Rows(0).Item("CurrencyName")) Then dtCurrencyDetail.Rows(0).Item("CurrencyName") = ""
                        currencyName = dtCurrencyDetail.Rows(0).Item("CurrencyName")
                    End If

                    ' currencyID holds the currency of the most recent cash payment. After the
                    ' loop it selects how change is split. It stays 0 if no cash payment exists.
                    currencyID = payment.FromCurrencyID

                    ' Both arrays grow by one at the same position, so entry i of the name array
                    ' belongs to the payment at entry i of the index array.
                    ReDim Preserve payByCurrencyName(payByCurrencyName.Length)
                    payByCurrencyName(payByCurrencyName.Length - 1) = currencyName

                    ReDim Preserve indexForPayByCurrencyID(indexForPayByCurrencyID.Length)
                    indexForPayByCurrencyID(indexForPayByCurrencyID.Length - 1) = indexList
                    ' The label shows the tendered foreign amount and name, while the right-hand
                    ' price printed below is the converted main-currency value.
                    If dtCurrencyDetail.Rows.Count <> 0 Then currencyName = clsUtilData.Currency_DisplayCurrencyPriceString(payment.FromCurrencyPrice, dtCurrencyDetail, dtCurrencyDetail.Rows(0)) & " " & currencyName

                    ' Converts the foreign amount to main currency using the payment's own
                    ' exchange rate and ratio.
                    priceInCurrency = clsUtilData.ConvertCurrencyToMainCurrency(payment.FromCurrencyPrice, payment.ExchangeRate, payment.MainCurrencyRatio)
                Else

                    dtCurrencyDetail = GetMainCurrencyDetail(clsVariable.POSDBUtil, clsVariable.POSConn, shopID, FormatDateForMySQL(saleDate))
                    If dtCurrencyDetail.Rows.Count = 0 Then
                        currencyName = ""
                        currencyID = 0
                    Else
                        currencyName = dtCurrencyDetail.Rows(0).Item("CurrencyName")
                        currencyID = dtCurrencyDetail.Rows(0).Item("CurrencyID")
                    End If

                    priceInCurrency = payment.Amount

                    ' Change is added only to the payment at indexForLastPayByCash, so that line
                    ' shows what was handed over. An amount of 80 with change 20 prints 100.
                    If indexList = indexForLastPayByCash Then
                        priceInCurrency += cashChange
                    End If

                    currencyName = Format(priceInCurrency, clsUtilData.StringFormat_Price) & " " & currencyName
                End If
                ' The printed price is the main-currency value in both branches.
                printPrice = Format(priceInCurrency, clsUtilData.StringFormat_Price)

                listText = POSLanguageFunction.GetLanguageText(24, 116, "Pay Cash") & " " & currencyName
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, listText, "", printPrice))

            End If
        Next

        '----- Insert Cash Change For Show On Receipt ----
        listCashChange = CreateCashChangeByCurrenyList(clsVariable.POSDBUtil, clsVariable.POSConn, cashChange, currencyID)

        ' The change list is built before this check, but change lines are only added when change
        ' is non-zero.
        If cashChange <> 0 Then

            '--- Insert & Skip Text Line On Receipt ----
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))

            ' With per-currency change entries, each non-zero entry gets its own line with its
            ' currency name. An empty list falls back to one line in main currency.
            If listCashChange.Count <> 0 Then
                For Each dataCashChange In listCashChange
                    ' Zero-value entries are skipped, so only currencies actually given back
                    ' appear.
                    If dataCashChange.fCashChange <> 0 Then

                        '-- Insert Cash Change Price ---
                        currencyName = POSLanguageFunction.GetLanguageText(24, 50, "Change :") & dataCashChange.szCurrencyName
                        printPrice = Format(dataCashChange.fCashChange, clsUtilData.StringFormat_Price)
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, _
                                                                                    8, _
                                                                                    currencyName, _
                                                                                    "", _
                                                                                    printPrice))
                    End If
                Next
            Else
                currencyName = POSLanguageFunction.GetLanguageText(24, 50, "Change :")
                printPrice = Format(cashChange, clsUtilData.StringFormat_Price)

                '-- Insert Cash Change Price ---
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, _
                                                                            8, _
                                                                            currencyName, _
                                                                            "", _
                                                                            printPrice))

            End If

        End If
    End Sub

    ''' <summary>
    ''' Prints the exchange-rate table for the foreign cash payments recorded by
    ''' InsertPayByCashForCurrencyInfoDataTable. arrayPayment must be the same list that was passed
    ''' there, because the stored values are positions in it.
    ''' </summary>
    Friend Sub InsertCurrencyExchangeRateInformationIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal shopID As Integer, ByVal saleDate As Date, ByVal arrayPayment As List(Of PrintPaymentDetail_Data), ByVal indexForPayByCurrencyID() As Integer, ByVal payByCurrencyName() As String)

        Dim indexList As Integer
        Dim strData, strPrice As String
        Dim payment As PrintPaymentDetail_Data

        strData = POSLanguageFunction.GetLanguageText(24, 122, "-- Exchange Rate --")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strData, ""))

        strData = POSLanguageFunction.GetLanguageText(24, 123, "สกุลเงิน")
        strPrice = POSLanguageFunction.GetLanguageText(24, 124, "Exchange Rate")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strData, "", strPrice))

        ' One row per recorded foreign payment. Paying the same currency twice therefore lists it
        ' twice.
        For indexList = 0 To indexForPayByCurrencyID.Length - 1

            ' Looks up the payment by its stored position, not by loop position.
            payment = arrayPayment(indexForPayByCurrencyID(indexList))

            ' Left column is the ratio followed by the currency name, and the right column is the
            ' rate, both in price format.
            strData = Format(payment.MainCurrencyRatio, clsUtilData.StringFormat_Price) & " " & payByCurrencyName(indexList)
            strPrice = Format(payment.ExchangeRate, clsUtilData.StringFormat_Price)

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strData, "", strPrice))

        Next

        '---[11/08/2009]--- Insert Empty Text Line --
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

    End Sub

    ''' <summary>
    ''' Adds one "Total For" line per row of dtExchangeInfo, showing totalPrice converted from main
    ''' currency into that row's currency. Rows print in table order, and an empty table adds
    ''' nothing.
    ''' </summary>
    Friend Sub InsertTotalPriceForEachCurrencyExchangeRateIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal totalPrice As Decimal, ByVal dtExchangeInfo As DataTable)
        Dim indexList As Integer
        Dim strData, strPrice As String
        Dim priceInCurrency As Decimal
        Dim strTotalFor As String

        '---[11/08/2009]--- Insert Exchange Rate Multiply By Total Price--
        strTotalFor = POSLanguageFunction.GetLanguageText(24, 126, "Total For")

        For indexList = 0 To dtExchangeInfo.Rows.Count - 1

            ' A null CurrencyName is overwritten with an empty string in the caller's table, so
            ' the change is visible after return.
            If IsDBNull(dtExchangeInfo.Rows(indexList).Item("CurrencyName")) Then dtExchangeInfo.Rows(indexList).Item("CurrencyName") = ""

            strData = strTotalFor & " : " & dtExchangeInfo.Rows(indexList).Item("CurrencyShortName")
            ' The conversion uses each row's own ExchangeRate and MainCurrencyRatio, and the
            ' result is formatted by the row's currency display settings.
            priceInCurrency = clsUtilData.ConvertMainCurrencyToOtherCurrency(totalPrice, dtExchangeInfo.Rows(indexList).Item("ExchangeRate"), dtExchangeInfo.Rows(indexList).Item("MainCurrencyRatio"))
            strPrice = clsUtilData.Currency_DisplayCurrencyPriceString(priceInCurrency, dtExchangeInfo, dtExchangeInfo.Rows(indexList))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 7, strData, "", strPrice))
        Next
    End Sub

    ''' <summary>
    ''' Reports whether printText fits on one receipt line, by measuring with the printer driver or
    ''' by asking the OPOS printer with its code page.
    ''' </summary>
    Private Function IsPrintTextInOneLine(ByVal clsVariable As ClassGlobalVariable, ByVal printText As String, ByVal printFont As System.Drawing.Font) As Boolean
        Dim maxPrintWidth As Integer, isEnoughForText As Boolean
        '--- If Not Print From OPOS ----
        If clsUtilData.POSPrintReceiptFromOPOS = False Then

            ' The allowed width is the left margin plus the paper width of the configured receipt
            ' printer.
            maxPrintWidth = clsUtilData.POSReceiptPrinter.MarginLeft + clsUtilData.POSReceiptPrinter.PaperWidth
            Try
                isEnoughForText = IsTextWithinLen(pdocReceiptInvoice.PrinterSettings.CreateMeasurementGraphics, printFont, printText, maxPrintWidth)
            Catch ex As Exception
                Dim errorStr As String = "Error For PrinterName : " & clsUtilData.POSReceiptPrinter.PrinterName & " : From pdocReceiptInvoice = " & pdocReceiptInvoice.PrinterSettings.PrinterName & " : " & ex.ToString()
                InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, errorStr)

                ' If measuring throws, the error and both printer names are logged and the text is
                ' treated as fitting, so printing continues.
                isEnoughForText = True
            End Try

            Return isEnoughForText

        Else
            ' OPOS printing delegates the check to the OPOS printer object using its configured
            ' code page.
            Return IsTextFitInOneLine(clsUtilData.OPOSReceiptPrinter, clsUtilData.OPOSPrinterCodePage, printText, False)
        End If

    End Function

    ''' <summary>
    ''' Masks a card number for printing unless the format asks for the full number.
    ''' </summary>
    Friend Function ReturnCreditCardNoForPrintReceipt(ByVal creditCardNo As String, ByVal printCCFormat As ReceiptFormat_Data.PrintCreditCardNoType) As String
        Dim strPrintText As String
        Dim lenOfCCNo As Integer, indexPos As Integer

        Select Case printCCFormat

            ' The full-number format returns the input untrimmed. Every other format trims and
            ' masks.
            Case ReceiptFormat_Data.PrintCreditCardNoType.PrintAllCreditCardNo

                '-- Print All Credit Card ---
                Return creditCardNo

            Case Else
                creditCardNo = Trim(creditCardNo)
                lenOfCCNo = Len(creditCardNo)

                ' Numbers of four characters or fewer come back trimmed but unmasked.
                If lenOfCCNo <= 4 Then Return creditCardNo


                '-- Clear String Before Print ...
                strPrintText = ""

                ' Writes one x for each character except the last four, with a space before each
                ' group of four. A 16-digit number gives " xxxx xxxx xxxx" and a 10-digit one
                ' gives " xxxx xx".
                For indexPos = 0 To lenOfCCNo - 5

                    If (indexPos Mod 4) = 0 Then
                        '-- Add 1 Space Into CreditCard No ---
                        strPrintText &= " "
                    End If

                    strPrintText &= "x"

                Next
                ' Mid is 1-based, so starting at length minus 3 takes the last four characters.
                ' "1234567812345678" becomes " xxxx xxxx xxxx 5678".
                strPrintText &= " " & Mid(creditCardNo, lenOfCCNo - 3)

                Return strPrintText
        End Select
    End Function

    ''' <summary>
    ''' Masks a member code of 16 or more trimmed characters by replacing zero-based positions 8 to
    ''' 11. Shorter codes are returned trimmed and unchanged.
    ''' </summary>
    Friend Function ReturnMemberCodeForPontaForPrintReceipt(ByVal memberCode As String) As String
        Dim indexPos As Integer, lenOfMemberCode As Integer
        Dim strPrintMemberCode As String

        lenOfMemberCode = Len(Trim(memberCode))

        If lenOfMemberCode < 16 Then Return Trim(memberCode)

        '-- For Ponta Code ---
        strPrintMemberCode = ""

        For indexPos = 0 To lenOfMemberCode - 1

            Select Case indexPos

                ' Positions 8 to 11 are the ninth to twelfth characters, so "ABCDEFGHIJKLMNOP"
                ' prints as "ABCDEFGHxxxxMNOP". Longer codes keep everything after position 11.
                Case 8 To 11

                    strPrintMemberCode &= "x"


                Case Else

                    strPrintMemberCode &= Trim(memberCode).Chars(indexPos)

            End Select

        Next

        Return strPrintMemberCode
    End Function

    ''' <summary>
    ''' Fetches hotspot accounts and prints a heading, then a username, password, optional usage
    ''' time and expiry block for each one. It then records each printed account against the
    ''' transaction.
    ''' </summary>
    Public Sub InsertReceiptWirelessUserNameIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal shopID As Integer, ByVal saleDate As Date, ByVal currentDateTime As String, ByVal defaultMinute As Integer, ByVal noPrintAccount As Integer)

        Dim dtWirelessInfo As DataTable
        Dim printTextInOnelineStr As String

        ' The account table is requested with noPrintAccount and defaultMinute for this shop and
        ' sale date. The rows it returns decide what is printed and linked below.
        dtWirelessInfo = PrintReceiptMySQL.GetAndSetHotSpotUserNamePassword(clsVariable.POSDBUtil, clsVariable.POSConn, shopID, 0, FormatDateForMySQL(saleDate), currentDateTime, defaultMinute, noPrintAccount)

        '--- In Case No Account On Database -----
        If dtWirelessInfo.Rows.Count = 0 Then

            ' With no rows, a message dialog is shown and the sub returns without adding any
            ' receipt lines or transaction links.
            printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 107, "ไม่มี internet account เหลือในฐานข้อมูลแล้ว กรุณาทำการสร้าง internet account เตรียมไว้ก่อนด้วย")
            POSFrontAuthorizeAndMessage.MessageDialog(printTextInOnelineStr, POSLanguageFunction.GetLanguageText(24, 108, "Inernet Account หมด"), MessageBoxIcon.None)

            Exit Sub
        End If

        printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 102, "Wireless Internet Access")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printTextInOnelineStr, "", "", True))

        ' One voucher block is printed per account, reading rows 0 to noPrintAccount - 1, or
        ' as many rows as came back when there are fewer.
        For indexFor As Integer = 0 To Math.Min(noPrintAccount, dtWirelessInfo.Rows.Count) - 1

            '-- Add User Name --
            printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 103, "Username :") & " " & dtWirelessInfo.Rows(indexFor).Item("UserName")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printTextInOnelineStr, "", "", False))

            '-- Add Password ---
            printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 104, "Password :") & " " & dtWirelessInfo.Rows(indexFor).Item("NetPassword")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printTextInOnelineStr, "", "", False))

            ' The usage-time line is printed only for a positive minute count.
            If defaultMinute > 0 Then

                printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 105, "UsageTime :") & " " & defaultMinute & " " & POSLanguageFunction.GetLanguageText(24, 109, "Minutes")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printTextInOnelineStr, "", "", False))

            End If

            printTextInOnelineStr = POSLanguageFunction.GetLanguageText(24, 106, "ExpireTime :") & " "
            ' A stored expiry prints as date and time. A null expiry prints as the day after the
            ' sale date, in date-only format.
            If IsDBNull(dtWirelessInfo.Rows(indexFor).Item("ExpireDateTime")) = False Then

                printTextInOnelineStr &= FormatDateTimeForDisplay(dtWirelessInfo.Rows(indexFor).Item("ExpireDateTime"), clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)

            Else
                printTextInOnelineStr &= FormatDateTimeForDisplay(saleDate.AddDays(1), clsUtilData.StringFormat_PrintReceiptDate, clsUtilData.CurrentCultureString)

            End If
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printTextInOnelineStr, "", "", False))

            ' Each account block ends with a type 8 entry carrying the expiry text and the last
            ' flag set to True.
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, printTextInOnelineStr, "", "", True))
        Next

        '-- Add WirelessHotSpotID Into Transaction For Store On Database ---
        Dim sqlTrans As MySql.Data.MySqlClient.MySqlTransaction = clsVariable.POSConn.BeginTransaction(IsolationLevel.Serializable)
        ' Links are written after all receipt lines have been added, so a database failure does
        ' not remove printed lines.
        Try
            ' Uses the same bound as the print loop, so only printed accounts are linked, with
            ' sequence numbers starting at 1.
            For indexFor As Integer = 0 To Math.Min(noPrintAccount, dtWirelessInfo.Rows.Count) - 1
                PrintReceiptMySQL.InsertNewTransactionUserNamePassword(clsVariable.POSDBUtil, clsVariable.POSConn, sqlTrans, transID, transComID, indexFor + 1, dtWirelessInfo.Rows(indexFor).Item("WirelessID"))
            Next
            sqlTrans.Commit()
        Catch ex As Exception
            ' Any exception rolls back every link insert and is not rethrown, so the caller sees
            ' no error.
            sqlTrans.Rollback()
        End Try
    End Sub
End Module
