' Saves the receipt lines held in the module-level arrayPOSReceiptData into the e-journal
' font-type and detail tables, and reads a stored receipt back for reprinting. Both operations are
' keyed by transID, transComID, printReceiptType and printNo. Saving first deletes the rows
' already stored under that key, so saving again replaces the receipt rather than adding to it.
' Reading loads the font rows into the module field dtFontTypeFromEJournal and returns the detail
' lines as an array of lists. A new list starts at each stored line whose NoNewLineAfterPrint is
' LineFeedAndScroll.
Partial Module PreparePrintReceiptFunction
    Friend Enum ReprintType As Integer
        ReprintReceipt = 0
        PrintVoidTransaction = 1
        ReprintAllTransaction = 2
        CancelReceiptForNewFullTax = 3
        ChangePaymentFromVoidTransaction = 4
        ReCreateEJournalOnly = 5
    End Enum

    Private Sub SaveAllDataPrintReceiptDetailForEJournal(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer)
        Dim i As Integer

        ' Both deletes run before the empty check below, so an empty arrayPOSReceiptData still
        ' clears whatever was stored under this key.
        POSDBSQLFront.POSEJournalSQL.DeleteReceiptInEReceiptDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, printReceiptType, printNo)
        POSDBSQLFront.POSEJournalSQL.DeleteReceiptInEReceiptFontType(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, printReceiptType, printNo)

        ' With no lines, neither font rows nor detail rows are written, and the key is left with
        ' no rows at all.
        If arrayPOSReceiptData.Count = 0 Then
            Exit Sub
        End If

        Dim data As POSTypeClass.PrintReceiptOrder_Data
        Dim underLineNumber As Integer
        Dim noNewLineAfterPrint As Integer
        Dim stringForSaveInGroup As String

        Dim stringBuild As System.Text.StringBuilder = New Text.StringBuilder
        ' Seven font rows, numbered 1 to 7, are appended one per receipt area, and each is
        ' followed by ", " so they can be sent as one batched insert.
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 1, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptFirstLineHeaderFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 2, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptOtherLineHeaderFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 3, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptFooterFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 4, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptDetailFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 5, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptProductAndPaymentFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 6, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptTableNoFont)) & ", ")
        stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptFontType(transID, transComID, printReceiptType, printNo, 7, pRoMiSeUtil.pRoMiSeUtil.FontToDisplayString(FrontUtil.clsUtilData.POSReceiptTotalPriceFont)) & ", ")
        stringForSaveInGroup = stringBuild.ToString
        ' Mid from position 1 with length Len - 2 drops the trailing ", "; for example "A, B, "
        ' (length 6) becomes "A, B".
        POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptFontTypeInGroup(clsVariable.POSDBUtil, clsVariable.POSConn, Mid(stringForSaveInGroup, 1, Len(stringForSaveInGroup) - 2)) 'delete last ", "

        stringBuild = New Text.StringBuilder
        ' Each line's sequence number is i + 1, so stored lines start at 1 and keep the order of
        ' arrayPOSReceiptData.
        For i = 0 To arrayPOSReceiptData.Count - 1
            data = arrayPOSReceiptData(i)

            ' The Boolean flag is stored as 1 or 0.
            If data.IsUnderLine = True Then
                underLineNumber = 1
            Else
                underLineNumber = 0
            End If

            ' The line-break mode is stored as 0, 1 or 2. Any unrecognised value is stored as 0,
            ' the same as No. RetrieveDataFromEJournalToArrayList compares this stored value with
            ' LineFeedAndScroll to decide where to split pages.
            Select Case data.NoNewLineAfterPrint
                Case POSTypeClass.PrintReceiptOrder_Data.NewLineAfterPrintType.No
                    noNewLineAfterPrint = 0
                Case POSTypeClass.PrintReceiptOrder_Data.NewLineAfterPrintType.NextLine
                    noNewLineAfterPrint = 1
                Case POSTypeClass.PrintReceiptOrder_Data.NewLineAfterPrintType.LineFeedAndScroll
                    noNewLineAfterPrint = 2
                Case Else
                    noNewLineAfterPrint = 0
            End Select
            stringBuild.Append(POSDBSQLFront.POSEJournalSQL.StringForSaveReceiptInEReceiptDetail(transID, transComID, printReceiptType, printNo, i + 1, data.LeftText, data.CenterText, data.RightText, data.NameText, data.LineType, underLineNumber, data.FontType, data.StartPosition, data.EndPosition, noNewLineAfterPrint) & ", ")

        Next
        stringForSaveInGroup = stringBuild.ToString
        ' Count is at least 1 here, so the loop has appended at least one ", " and the Len - 2
        ' trim cannot go negative.
        POSDBSQLFront.POSEJournalSQL.SaveReceiptInEReceiptDetailInGroup(clsVariable.POSDBUtil, clsVariable.POSConn, Mid(stringForSaveInGroup, 1, Len(stringForSaveInGroup) - 2)) 'delete last ", "

    End Sub


    ''' <summary>
    ''' Returns an array of lists. Element 0 always exists, so an empty detail table gives one empty
    ''' list. A row marked LineFeedAndScroll is not added as a line; it only opens the next list.
    ''' For example, stored rows A, B, LF, C give {[A, B], [C]}, and a trailing LF row gives an
    ''' empty last list. This call also overwrites the module field dtFontTypeFromEJournal.
    ''' </summary>
    Friend Function RetrieveDataFromEJournalToArrayList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer) As List(Of POSTypeClass.PrintReceiptOrder_Data)()
        Dim dtDetail As DataTable
        Dim i As Integer
        Dim currentRow As Integer
        Dim returnValue() As List(Of POSTypeClass.PrintReceiptOrder_Data)

        dtFontTypeFromEJournal = PrintReceiptMySQL.EJournal_GetEPrintReceiptFontType(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, printReceiptType, printNo)

        dtDetail = PrintReceiptMySQL.EJournal_GetEPrintReceiptDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, printReceiptType, printNo)

        ReDim returnValue(0)
        currentRow = 0
        returnValue(currentRow) = New List(Of POSTypeClass.PrintReceiptOrder_Data)

        For i = 0 To dtDetail.Rows.Count - 1
            If dtDetail.Rows(i).Item("NoNewLineAfterPrint") = POSTypeClass.PrintReceiptOrder_Data.NewLineAfterPrintType.LineFeedAndScroll Then
                currentRow = currentRow + 1
                ' ReDim Preserve grows the array by one and keeps the earlier lists.
                ReDim Preserve returnValue(currentRow)
                returnValue(currentRow) = New List(Of POSTypeClass.PrintReceiptOrder_Data)
            Else
                ' Null text columns are replaced with "" inside the DataTable itself, so the CStr
                ' conversions below do not fail on DBNull.
                If IsDBNull(dtDetail.Rows(i).Item("LeftText")) Then
                    dtDetail.Rows(i).Item("LeftText") = ""
                End If
                If IsDBNull(dtDetail.Rows(i).Item("RightText")) Then
                    dtDetail.Rows(i).Item("RightText") = ""
                End If
                If IsDBNull(dtDetail.Rows(i).Item("CenterText")) Then
                    dtDetail.Rows(i).Item("CenterText") = ""
                End If
                If IsDBNull(dtDetail.Rows(i).Item("NameText")) Then
                    dtDetail.Rows(i).Item("NameText") = ""
                End If
                ' Only the text columns are null-checked. LineType, FontType, IsUnderLine,
                ' StartPosition, EndPosition and NoNewLineAfterPrint must hold values, or the
                ' conversions fail.
                returnValue(currentRow).Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(CInt(dtDetail.Rows(i).Item("LineType")), CInt(dtDetail.Rows(i).Item("FontType")), CStr(dtDetail.Rows(i).Item("LeftText")), CStr(dtDetail.Rows(i).Item("CenterText")), CStr(dtDetail.Rows(i).Item("RightText")), CStr(dtDetail.Rows(i).Item("NameText")), CBool(dtDetail.Rows(i).Item("IsUnderLine")), CDec(dtDetail.Rows(i).Item("StartPosition")), CDec(dtDetail.Rows(i).Item("EndPosition")), CInt(dtDetail.Rows(i).Item("NoNewLineAfterPrint"))))
            End If
        Next

        Return returnValue

    End Function


End Module
