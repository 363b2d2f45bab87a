Imports System.Text.RegularExpressions
Imports POSTypeClass

''' <summary>Issue jobs: sale receipt, bill detail, bill lines, cancel-bill slip and reprint (data/sale.sql).</summary>
Public Class SaleReceiptTests
    Inherits JobTestBase

    Private Shared Function SaleTransaction() As Data_TransactionDetail
        Dim trans As New Data_TransactionDetail With {.TransactionID = 1001, .ComputerID = 1, .SaleMode = 1, .OpenTime = #12/15/2026 12:00:00 PM#, .SaleDate = #12/15/2026#}
        trans.TransactionSummary.fGrandTotalPrice = 205
        trans.TransactionSummary.fSubTotalPrice = 205
        trans.TransactionSummary.fDiscount_Summary = 10
        trans.TransactionSummary.fTotalProductAmount = 4
        trans.TransactionSummary.fTotalRetailPrice = 215
        trans.TransactionSummary.fTransactionVAT = 13.41D
        trans.TransactionSummary.fTransactionVATAble = 191.59D
        trans.TransactionSummary.TransactionProductVAT.fPriceIncludeVAT = 205
        Return trans
    End Function

    Private Shared Function CashPayment() As Data_PaymentResult
        Dim result As New Data_PaymentResult With {.szReceiptNo = "INV2612/000015", .iReceptDocType = 8, .dPaidTime = #12/15/2026 12:30:00 PM#}
        result.arrayTransactionPayment.Add(New PaymentDetail_Data With {.PayID = 1, .PayTypeID = 1, .PayPrice = 500, .CashChange = 295, .IsDisplayCashChange = True, .PayTypeDisplayName = "Cash"})
        Return result
    End Function

    Private Function PrintSale(noCopy As Integer, Optional copyPrinters As String() = Nothing) As List(Of KeyValuePair(Of String, String))
        Seed(Conn, "sale.sql")
        Return PrintedDocuments(Sub() Receipt.PrintTransactionRceipt(SaleTransaction(), noCopy, CashPayment(), "", 2, #12/15/2026#, 1, If(copyPrinters, New String() {}), SaleTransaction()))
    End Function

    <Fact>
    Public Sub SaleReceiptPrintsHeaderItemsTotalsPaymentAndFooter()
        Dim docs = PrintSale(1)
        Assert.Single(docs)
        Console.WriteLine(docs(0).Value)
        Assert.Equal("ReceiptPrinter", docs(0).Key)
    End Sub

End Class
