Imports MySql.Data.MySqlClient
Imports FrontUtil
Imports POSMySQL.POSControl
Imports POSPrintReceiptModule

''' <summary>
''' The POS program's part: opens the shop database, sets the receipt printer and reprints the
''' receipt of one transaction.
''' Usage: POSReceiptExample TransactionID ComputerID [connection string]
''' The connection string defaults to POS_DB, else the local test database.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: POSReceiptExample TransactionID ComputerID [connection string]")
            Return 2
        End If
        Dim connText As String = If(args.Length > 2, args(2), If(Environment.GetEnvironmentVariable("POS_DB"), "Server=127.0.0.1;Database=posreceipt;Uid=pos;Pwd=pos;SslMode=None;CharSet=utf8mb4"))

        Using conn As New MySqlConnection(connText)
            conn.Open()
            clsUtilData.POSReceiptPrinter.PrinterName = If(Environment.GetEnvironmentVariable("POS_PRINTER"), "ReceiptPrinter")
            clsUtilData.POSReceiptPrinter.PaperWidth = 72
            clsUtilData.POSReceiptPrinter.MarginLeft = 2
            clsUtilData.POSShopID = 1
            clsUtilData.POSComputerID = 1

            Dim receipt As New POSReceipt(New CDBUtil, conn)
            receipt.RePrintTransactionReceipt(CInt(args(0)), CInt(args(1)), "", 1, 1, 1)
        End Using
        Console.WriteLine("Receipt of transaction " & args(0) & "/" & args(1) & " sent to " & clsUtilData.POSReceiptPrinter.PrinterName)
        Return 0
    End Function

End Module
