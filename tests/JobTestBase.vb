Imports MySql.Data.MySqlClient
Imports FrontUtil
Imports POSMySQL.POSControl
Imports POSTypeClass

''' <summary>
''' Each job test starts as the POS program starts a shop day: an empty database with the shop of
''' data/shop.sql, the settings a shop sets in clsUtilData, and a new POSReceipt on an open
''' connection.
''' </summary>
Public MustInherit Class JobTestBase
    Implements IDisposable

    Protected ReadOnly Conn As MySqlConnection
    Protected ReadOnly Receipt As POSReceipt

    Protected Sub New()
        Conn = OpenConnection()
        ResetDatabase(Conn)
        Seed(Conn, "shop.sql")

        clsUtilData.POSReceiptPrinter = New ReceiptPrinterSetting With {.PrinterName = "ReceiptPrinter", .PaperWidth = 72, .MarginLeft = 2}
        clsUtilData.POSShopID = 1
        clsUtilData.POSComputerID = 1
        clsUtilData.POSShopVAT = 7
        clsUtilData.POSShopProperty = NewRow(clsUtilData.POSShopProperty)
        clsUtilData.POSShopProperty("PrintVATInReceipt") = 1
        clsUtilData.POSComputerProperty = NewRow(clsUtilData.POSComputerProperty)
        clsUtilData.POSComputerProperty("ComputerName") = "POS-1"
        clsUtilData.POSMainProperty = NewRow(clsUtilData.POSMainProperty)
        clsUtilData.POSProgramPropertyList = CType(clsUtilData.POSProgramPropertyList, DataTable).Clone()
        clsUtilData.POSPrintShortReceiptType = PrintShortReceiptType.NoPrintReceipt
        clsUtilData.POSPrintReceiptFromOPOS = False
        clsUtilData.POSPTTProperty = New LoyaltyFeatureProperty
        clsUtilData.POSStaffData = New StaffData With {.szStaffCode = "S007", .szStaffFirstName = "Anong"}
        clsUtilData.POSHotspotWirelessFeature = False
        clsUtilData.POSExchangeCurrncyFeature = False
        clsUtilData.POSMainSystemCompany = 0
        clsUtilData.POSCurrentInterface = ShopType.ShopWithTransaction

        Receipt = New POSReceipt(New CDBUtil, Conn)
    End Sub

    Private Shared Function NewRow(template As DataRow) As DataRow
        Dim table = template.Table.Clone()
        Return table.Rows.Add()
    End Function

    ''' <summary>Sets a program property as the POS program loads it (program 0, the common one).</summary>
    Protected Shared Sub SetProgramProperty(propertyID As Integer, value As Integer, Optional textValue As String = "")
        CType(clsUtilData.POSProgramPropertyList, DataTable).Rows.Add(propertyID, 0, value, textValue)
    End Sub

    Protected Sub Execute(sql As String)
        Using cmd As New MySqlCommand(sql, Conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Protected Function Count(sql As String) As Integer
        Return CInt(QueryValue(Conn, sql))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Conn.Dispose()
    End Sub

End Class
