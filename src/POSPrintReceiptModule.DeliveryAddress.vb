' Reads the delivery details of one transaction and appends formatted lines for them to the
' module-level arrayPOSReceiptData list, which is only added to here and never cleared. Null
' columns in the first returned row are first replaced with empty strings, so that the later
' comparisons and concatenations work on strings. The layout then depends on the configured main
' system company. One branch prints the name, phones, street, address lines, note, rider and a
' promise time. The other branch prints a heading, the name, a combined address line, phones and
' note.
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports POSTypeClass
Imports POSDBSQLFront.POSManageTransaction
Imports POSDBSQLFront.POSSumRealTimeReport
Imports pRoMiSeProgramProperty.ClassProgramProperty
Imports POSMySQL.POSControl
Imports POSCalculateDataForExport

Partial Module POSPrintReceiptModule
    ''' <summary>
    ''' transID and transComID select the transaction. isInFrontTable is passed unchanged to both
    ''' transaction lookups made here.
    ''' </summary>
    Friend Sub InsertDeliveryAddressDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isInFrontTable As Boolean)
        Dim dtDeliverTran As DataTable = PrintReceiptMySQL.GetTransactionDeliveryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, FrontUtil.POSLanguageFunction.POSLangID, isInFrontTable)

        ' If the query returns no row, nothing is added, so the receipt gets no delivery section.
        ' Only row 0 is ever read.
        If dtDeliverTran.Rows.Count = 0 Then Exit Sub
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryName")) = True Then dtDeliverTran.Rows(0).Item("DeliveryName") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryAddress1")) = True Then dtDeliverTran.Rows(0).Item("DeliveryAddress1") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryAddress2")) = True Then dtDeliverTran.Rows(0).Item("DeliveryAddress2") = ""
        ' A Try block is used for this column, and for DeliveryDistrict and DeliveryAddressArea,
        ' because the column may be absent. Reading a missing column throws, the exception is
        ' swallowed, and the rest of the normalisation still runs.
        Try
            If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryAddressName")) = True Then dtDeliverTran.Rows(0).Item("DeliveryAddressName") = ""
        Catch ex As Exception

        End Try
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryCity")) = True Then dtDeliverTran.Rows(0).Item("DeliveryCity") = ""
        Try
            If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryDistrict")) = True Then dtDeliverTran.Rows(0).Item("DeliveryDistrict") = ""
        Catch ex As Exception

        End Try
        Try
            If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryAddressArea")) = True Then dtDeliverTran.Rows(0).Item("DeliveryAddressArea") = ""
        Catch ex As Exception

        End Try
        If IsDBNull(dtDeliverTran.Rows(0).Item("ProvinceName")) = True Then dtDeliverTran.Rows(0).Item("ProvinceName") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryZipCode")) = True Then dtDeliverTran.Rows(0).Item("DeliveryZipCode") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryTelephone")) = True Then dtDeliverTran.Rows(0).Item("DeliveryTelephone") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryMobile")) = True Then dtDeliverTran.Rows(0).Item("DeliveryMobile") = ""
        ' Both values are strings by this point, so a mobile number equal to the telephone number
        ' is cleared and printed only once. If both are empty, the mobile simply stays empty.
        If dtDeliverTran.Rows(0).Item("DeliveryMobile") = dtDeliverTran.Rows(0).Item("DeliveryTelephone") Then dtDeliverTran.Rows(0).Item("DeliveryMobile") = ""
        If IsDBNull(dtDeliverTran.Rows(0).Item("DeliveryNote")) = True Then dtDeliverTran.Rows(0).Item("DeliveryNote") = ""
        Dim strDispatchName As String = ""
        ' Any exception from the DispatchID comparison or the staff lookup leaves the rider name
        ' empty. It does not abort the receipt. First and last names are joined by two spaces.
        Try
            If dtDeliverTran.Rows(0).Item("DispatchID") <> 0 Then
                Dim dtStaff As DataTable = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, dtDeliverTran.Rows(0).Item("DispatchID"))
                If dtStaff.Rows.Count > 0 Then
                    strDispatchName = dtStaff.Rows(0).Item("StaffFirstName") & "  " & dtStaff.Rows(0).Item("StaffLastName")
                End If
            End If
        Catch ex As Exception

        End Try
        Dim strTextOut As String
        Select Case FrontUtil.clsUtilData.POSMainSystemCompany
            Case POSTypeClass.MainSystemForCompany.CydenixFoodIndustry
                ' Opens the section with an empty entry. The closing entry after the promise time
                ' uses a different second code.
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 4, "", "", ""))
                ' The customer name is upper-cased only in this branch.
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 43, "ชื่อ") & " : " & UCase(dtDeliverTran.Rows(0).Item("DeliveryName"))
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                strTextOut = ""
                ' Example: telephone "021234567" and mobile "0812345678" print as "Tel. :
                ' 021234567,0812345678". If the mobile equalled the telephone, it was cleared
                ' earlier, so only one number is printed. If both are empty, only the label is
                ' printed.
                If dtDeliverTran.Rows(0).Item("DeliveryTelephone") <> "" Then
                    strTextOut = dtDeliverTran.Rows(0).Item("DeliveryTelephone")
                End If
                If dtDeliverTran.Rows(0).Item("DeliveryMobile") <> "" Then
                    If strTextOut <> "" Then strTextOut = strTextOut + ","
                    strTextOut = strTextOut & dtDeliverTran.Rows(0).Item("DeliveryMobile")
                End If
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 22, "Tel. :") & " " & Trim(strTextOut)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                ' If the column is absent, "Street : " is printed with nothing after it.
                strTextOut = "Street : " & If(dtDeliverTran.Columns.Contains("DeliveryAddressArea"), dtDeliverTran.Rows(0).Item("DeliveryAddressArea"), "")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                Dim strAddress As String = FrontUtil.POSLanguageFunction.GetLanguageText(24, 44, "ที่อยู่")
                ' Builds one space per character of the address label, for example 7 spaces for a
                ' 7-character label. This indents the continuation lines for DeliveryAddress2 and
                ' DeliveryAddressName.
                Dim strSpacing As String = ""
                For i = 0 To Len(strAddress) - 1
                    strSpacing = strSpacing + " "
                Next
                strTextOut = strAddress & " : " & dtDeliverTran.Rows(0).Item("DeliveryAddress1")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                strTextOut = ""
                strTextOut = Trim(dtDeliverTran.Rows(0).Item("DeliveryAddress2"))
                If strTextOut <> "" Then
                    strTextOut = strSpacing & strTextOut
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                End If
                ' If DeliveryAddressName is missing, the Catch yields "" and the line is skipped.
                ' Unlike DeliveryAddress2, this value is not trimmed.
                Try
                    strTextOut = dtDeliverTran.Rows(0).Item("DeliveryAddressName")
                Catch ex As Exception
                    strTextOut = ""
                End Try
                If strTextOut <> "" Then
                    strTextOut = strSpacing & strTextOut
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                End If
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 45, "หมายเหตุ") & " : " & dtDeliverTran.Rows(0).Item("DeliveryNote")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                strTextOut = "Rider : " & strDispatchName
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                ' When no order time is stored, the table's opening time is written into the row
                ' and used in its place.
                If IsDBNull(dtDeliverTran.Rows(0).Item("OrderDateTime")) = True Then
                    dtDeliverTran.Rows(0).Item("OrderDateTime") = POSDBSQLFront.POSManageTransaction.GetOpenTableTime(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isInFrontTable)
                End If
                Dim datCustCome As DateTime = dtDeliverTran.Rows(0).Item("OrderDateTime")
                ' Promise time is the order time plus QuoteTime minutes, for example 12:10 plus 25
                ' gives 12:35. If QuoteTime cannot be used, such as when it is null, 30 minutes is
                ' added instead, giving 12:40.
                Try
                    datCustCome = datCustCome.AddMinutes(dtDeliverTran.Rows(0).Item("QuoteTime"))
                Catch ex As Exception
                    datCustCome = datCustCome.AddMinutes(30)
                End Try
                strTextOut = "Promise Time : " & Format(datCustCome, FrontUtil.clsUtilData.StringFormat_PrintReceiptTime)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 7, strTextOut, "", ""))
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
            ' Every other company uses this generic layout, which has no rider line, no street
            ' line and no promise time.
            Case Else
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 4, "", "", ""))
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 42, "รายละเอียดการส่งสินค้า")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 4, strTextOut, "", ""))
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 43, "ชื่อ") & " " & dtDeliverTran.Rows(0).Item("DeliveryName")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 4, strTextOut, "", ""))
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 44, "ที่อยู่") & " " & dtDeliverTran.Rows(0).Item("DeliveryAddress1")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                strTextOut = ""
                ' Address2, City, District, Province and Zip are joined into one line, and blank
                ' parts are skipped. Each part after Address2 is prefixed with a space. For
                ' example, an empty Address2 with City "X" and Zip "10110" gives " X 10110", and
                ' the leading space is kept in the printed text.
                If Trim(dtDeliverTran.Rows(0).Item("DeliveryAddress2")) <> "" Then
                    strTextOut = dtDeliverTran.Rows(0).Item("DeliveryAddress2")
                End If
                If Trim(dtDeliverTran.Rows(0).Item("DeliveryCity")) <> "" Then
                    strTextOut = strTextOut & " " & dtDeliverTran.Rows(0).Item("DeliveryCity")
                End If
                ' DeliveryDistrict may be absent from the table. A missing column only drops this
                ' part from the combined address line.
                Try
                    If Trim(dtDeliverTran.Rows(0).Item("DeliveryDistrict")) <> "" Then
                        strTextOut = strTextOut & " " & dtDeliverTran.Rows(0).Item("DeliveryDistrict")
                    End If
                Catch ex As Exception

                End Try
                If Trim(dtDeliverTran.Rows(0).Item("ProvinceName")) <> "" Then
                    strTextOut = strTextOut & " " & dtDeliverTran.Rows(0).Item("ProvinceName")
                End If
                If Trim(dtDeliverTran.Rows(0).Item("DeliveryZipCode")) <> "" Then
                    strTextOut = strTextOut & " " & dtDeliverTran.Rows(0).Item("DeliveryZipCode")
                End If
                ' The combined line is added only when at least one of its parts is non-blank.
                If Trim(strTextOut) <> "" Then
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                End If
                strTextOut = ""
                ' The phones are joined the same way as in the first branch, so a duplicate mobile
                ' number is already cleared.
                If dtDeliverTran.Rows(0).Item("DeliveryTelephone") <> "" Then
                    strTextOut = dtDeliverTran.Rows(0).Item("DeliveryTelephone")
                End If
                If dtDeliverTran.Rows(0).Item("DeliveryMobile") <> "" Then
                    If strTextOut <> "" Then strTextOut = strTextOut + ","
                    strTextOut = strTextOut & dtDeliverTran.Rows(0).Item("DeliveryMobile")
                End If
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 22, "Tel. :") & " " & Trim(strTextOut)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
                ' The note line is always printed, even when the note is empty, leaving just the
                ' label.
                strTextOut = FrontUtil.POSLanguageFunction.GetLanguageText(24, 45, "หมายเหตุ") & " " & dtDeliverTran.Rows(0).Item("DeliveryNote")
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 4, strTextOut, "", ""))
        End Select
    End Sub

End Module
