Imports System.IO
Imports POSTypeClass

''' <summary>Other jobs: queue ticket, reference slip, deposit list, coupon, web order reference, CRM activation, data list and OPOS printing.</summary>
Public Class OtherJobTests
    Inherits JobTestBase

    <Fact>
    Public Sub Explore()
        Seed(Conn, "queue.sql")
        Seed(Conn, "slips.sql")
        Dim list As New List(Of Data_DepositProductDetailByDate) From {
            New Data_DepositProductDetailByDate With {.dViewDate = #12/20/2026#, .bViewByPickupDate = True, .szProductName = "Birthday cake", .fAmount = 1},
            New Data_DepositProductDetailByDate With {.dViewDate = #12/20/2026#, .bViewByPickupDate = True, .szProductName = "Croissant", .fAmount = 12},
            New Data_DepositProductDetailByDate With {.dViewDate = #12/21/2026#, .bViewByPickupDate = False, .szProductName = "Latte", .fAmount = 1500}}
        Dim docs = PrintedDocuments(Sub() Receipt.PrintDepositProductList(list))
        docs.AddRange(PrintedDocuments(Sub() Receipt.PrintDepositProductList(New List(Of Data_DepositProductDetailByDate))))
        docs.AddRange(PrintedDocuments(Sub() Receipt.PrintCouponBarCodeToPrinter(New List(Of String) From {"Coupon", "10% off"}, "CP12345678", New List(Of String) From {"Valid until 31/12/2026"})))
        docs.AddRange(PrintedDocuments(Sub() Receipt.PrintOrderRefForWebAPIToPrinter(8, 1, "WEB-778")))
        docs.AddRange(PrintedDocuments(Sub() Receipt.PrintCRMActivateMemberPrinter(New CRMActivateMember_Data With {.MemberCode = "M0042", .PINCode = "9137"})))
        For Each d In docs
            Console.WriteLine("=== " & d.Key)
            Console.WriteLine(d.Value)
        Next
    End Sub

End Class
