' Resets receipt-printing state by emptying the receipt data list, setting both QR survey indexes
' to -1 and clearing the print-copy flag.
Imports POSPrintReceiptModule.CLS
Imports POSCalculateDataForExport
Imports POSMySQL
Imports POSTypeClass.Constants
Imports POSPaymentFunction

Partial Module PreparePrintReceiptFunction

    Private Sub ClearArrayReceiptListAndResetIndex()
        arrayPOSReceiptData.Clear()
        startQRSurveyIndex = -1
        endQRSurveyIndex = -1
        bolIsPrintCopy = False
    End Sub

End Module
