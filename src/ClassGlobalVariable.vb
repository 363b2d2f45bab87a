Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

''' <summary>
''' The state one POSReceipt hands to every print routine: the POS program's DB helper and open
''' connection, the receipt print options and the customer of the transaction being printed.
''' </summary>
Friend Class ClassGlobalVariable

    Public POSDBUtil As CDBUtil
    Public POSConn As MySqlConnection
    Public receiptFormat As ReceiptFormat_Data
    Public POSCustomerData As POSTypeClass.CustomerDetail_Data = New POSTypeClass.CustomerDetail_Data
    Public ForMalayformat As Boolean
    Public printStockOnlyType As Integer
    Public printStockOnlyForPayType As Integer() = New Integer() {}

    Sub New(dbUtil As CDBUtil, conn As MySqlConnection)
        POSDBUtil = dbUtil
        POSConn = conn
        ' The shop's stored receipt-format string; without one every option keeps its default.
        receiptFormat = ReceiptFormat_Data.SetReceiptFormatPropertyForPrint(pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(
            FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.ReceiptFormatSetting, ""))
    End Sub

End Class
