' Stand-in for the vendor assembly pRoMiSeUtil: general helpers (date/SQL text, fonts, receipt numbers, rounding).
Imports System.Globalization

Namespace pRoMiSeUtil

    Public Module pRoMiSeUtil

        Public Function FormatDateTimeForDisplay(value As Date, formatString As String, cultureName As String) As String
            Return value.ToString(formatString, New CultureInfo(cultureName))
        End Function

        ''' <summary>Quoted SQL date literal, e.g. '2024-01-31'.</summary>
        Public Function FormatDateForMySQL(value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>Quoted SQL datetime literal, e.g. '2024-01-31 13:05:00'.</summary>
        Public Function FormatDateTimeForMySQL(value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>Font as storable text, e.g. "Tahoma, 8.25pt, style=Bold".</summary>
        Public Function FontToDisplayString(font As Font) As String
            Return New FontConverter().ConvertToInvariantString(font)
        End Function

        ''' <summary>Inverse of FontToDisplayString.</summary>
        Public Function FontFromRegistry(fontText As String) As Font
            Return CType(New FontConverter().ConvertFromInvariantString(fontText), Font)
        End Function

        ''' <summary>Receipt number: header, 2-digit year and month, "/", 6-digit ID, e.g. "INV2401/000123".</summary>
        Public Function GetReceiptHeader(header As String, receiptYear As Integer, receiptMonth As Integer, receiptID As Integer) As String
            Return GetReceiptHeader(header, 1, receiptYear, receiptMonth, receiptID)
        End Function

        ''' <summary>resetReceiptType 0 = never reset (header & ID), 1 = monthly (year, month and ID), 2 = yearly (year and ID).</summary>
        Public Function GetReceiptHeader(header As String, resetReceiptType As Integer, receiptYear As Integer, receiptMonth As Integer, receiptID As Integer) As String
            Dim period As String = ""
            If resetReceiptType = 1 Then period = (receiptYear Mod 100).ToString("00") & receiptMonth.ToString("00") & "/"
            If resetReceiptType = 2 Then period = (receiptYear Mod 100).ToString("00") & "/"
            Return header & period & receiptID.ToString("000000")
        End Function

        ''' <summary>Escapes backslashes and single quotes for use inside '...'.</summary>
        Public Function ReplaceSuitableStringForSQL(text As String) As String
            Return text.Replace("\", "\\").Replace("'", "''")
        End Function

        ''' <summary>Applies each row's PrefixTextPrinting to the product name: PositionPrefix 1 = after the name,
        ''' otherwise before it (after childLinePrefix when the name starts with it).</summary>
        Public Sub SetProductNameBySaleMode(dt As DataTable, productNameColumn As String, prefixTextColumn As String, Optional childLinePrefix As String = "")
            For Each row As DataRow In dt.Rows
                Dim prefix As String = If(IsDBNull(row(prefixTextColumn)), "", CStr(row(prefixTextColumn)).Trim())
                If prefix = "" Then Continue For
                Dim name As String = CStr(row(productNameColumn))
                If Not IsDBNull(row("PositionPrefix")) AndAlso CInt(row("PositionPrefix")) = 1 Then
                    row(productNameColumn) = name & " " & prefix
                ElseIf childLinePrefix <> "" AndAlso name.StartsWith(childLinePrefix) Then
                    row(productNameColumn) = childLinePrefix & prefix & " " & name.Substring(childLinePrefix.Length)
                Else
                    row(productNameColumn) = prefix & " " & name
                End If
            Next
        End Sub

        Public Function HasFieldInDataTable(dt As DataTable, fieldName As String) As Boolean
            Return dt.Columns.Contains(fieldName)
        End Function

        ''' <summary>15 digits: ComputerID (5) and TransactionID (10).</summary>
        Public Function CreateStringForPrintBarCodeAtPrintbillDetail(transactionID As Integer, computerID As Integer) As String
            Return computerID.ToString("D5") & transactionID.ToString("D10")
        End Function

        ''' <summary>21 digits: close ComputerID (5), DocType (2), year (4), month (2) and ReceiptID (8).</summary>
        Public Function CreateStringForPrintDepositDeliveryBarCode(closeComputerID As Integer, docType As Integer, receiptYear As Integer, receiptMonth As Integer, receiptID As Integer) As String
            Return closeComputerID.ToString("D5") & docType.ToString("D2") & receiptYear.ToString("D4") & receiptMonth.ToString("D2") & receiptID.ToString("D8")
        End Function

        ''' <summary>roundType 1 = up, 2 = down, other = nearest (half away from zero), to noOfDigit decimals; roundTo is not used.</summary>
        Public Function RoundingPrice(price As Decimal, roundType As Integer, roundTo As POSTypeClass.RoundTo, noOfDigit As Integer) As Decimal
            Dim factor As Decimal = CDec(Math.Pow(10, noOfDigit))
            Select Case roundType
                Case 1 : Return Math.Ceiling(price * factor) / factor
                Case 2 : Return Math.Floor(price * factor) / factor
                Case Else : Return Math.Round(price, noOfDigit, MidpointRounding.AwayFromZero)
            End Select
        End Function

    End Module

    Public Class QRSurvey_FullLoopFunction

        ''' <summary>Survey path "projectCode/shopCode/TransactionID-ComputerID".</summary>
        Public Shared Function CreateQRSurveyFullLoopUniquePath(shopCode As String, projectCode As String, transDetail As DataRow) As String
            Return projectCode & "/" & shopCode & "/" & transDetail("TransactionID") & "-" & transDetail("ComputerID")
        End Function

    End Class

End Namespace
