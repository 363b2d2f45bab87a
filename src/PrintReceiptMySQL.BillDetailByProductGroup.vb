' Builds per-terminal receipt working tables in MySQL and small SQL fragments for them, plus two
' helpers: a check for a transaction in the front table and a flag setter for buffet products. The
' product-group path copies order lines from OrderDetailANDDiscount into a staging table, reads
' them back sorted by product group and department, and appends VALUES tuples to a shared
' StringBuilder. A row counter is passed ByRef with that builder, and
' CheckAndInsertDataIntoCurrentOrder flushes both into multi-row INSERTs on CurrentOrder. Option
' Strict Off lets DataRow values and Objects be compared with integers and passed to Integer
' parameters without explicit casts.
Option Strict Off
Imports System.Text
Imports MySql.Data.MySqlClient
Imports POSMySQL
Imports pRoMiSeUtil.pRoMiSeUtil

Partial Friend Class PrintReceiptMySQL

    ''' <summary>
    ''' Returns True when OrderTransactionFront holds at least one row for this transaction and
    ''' computer pair. All columns are fetched, but only the row count decides the result.
    ''' </summary>
    Public Shared Function IsTransactionExistInFrontTable(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As Boolean
        Dim dTable As DataTable
        Dim sSQL As String
        sSQL = "Select * From OrderTransactionFront Where TransactionID = " & transID & " AND ComputerID = " & transComID
        dTable = dbUtil.List(sSQL, objCnn)
        If dTable.Rows.Count = 0 Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Marks in place every print-order row whose ProductID is configured as a buffet product, by
    ''' setting its IsBuffetProduct to 1. Rows with no match keep whatever value they already had.
    ''' </summary>
    Public Shared Sub SetIsBuffetProductForPrintOrderDataTable(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByRef dtPrintOrder As DataTable)
        ' Without this exit an empty table leaves the ID list empty. Mid below would then get a
        ' negative length and throw.
        If dtPrintOrder.Rows.Count = 0 Then Exit Sub
        Dim dtResult As DataTable
        Dim i, j As Integer
        Dim arrDRFind As DataRow()
        Dim sProductIDList As String = ""
        ' Builds the IN list with one entry per row, so a product that appears twice is listed
        ' twice, which the IN clause tolerates.
        For i = 0 To dtPrintOrder.Rows.Count - 1
            sProductIDList &= dtPrintOrder.Rows(i)("ProductID") & ", "
        Next
        ' Drops the trailing ", " left by the loop, e.g. "5, 7, " becomes "5, 7".
        sProductIDList = Mid(sProductIDList, 1, Len(sProductIDList) - 2)
        Dim sSQL As String = "Select * From ProductBuffetSetting Where ProductBuffetID IN (" & sProductIDList & ") "
        dtResult = dbUtil.List(sSQL, objCnn)
        For i = 0 To dtResult.Rows.Count - 1
            ' A buffet setting row can match several print-order rows that share a ProductID, and
            ' each one is flagged.
            arrDRFind = dtPrintOrder.Select("ProductID = " & dtResult.Rows(i)("ProductBuffetID"))
            For j = 0 To arrDRFind.Length - 1
                arrDRFind(j)("IsBuffetProduct") = 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tuple order must match the column list in the product-group INSERT. Only the product name is
    ''' quoted, after passing through ReplaceSuitableStringForSQL.
    ''' </summary>
    Private Shared Function StringForCurrentOrderForGroupingOrderByProductGroup(ByVal productID As Integer, ByVal orderDetailID As Integer, ByVal orderLinkID As Integer, ByVal parentOrderID As Integer, _
                ByVal orderNo As Integer, ByVal productName As String, ByVal productSetType As Integer, ByVal productDeptID As Integer, ByVal printReceiptGroupingDept As Integer, _
                ByVal isReturnProduct As Integer, ByVal saleMode As Integer, ByVal vatType As Integer, ByVal isSCDDiscount As Integer) As String
        ' Numeric fields go in unquoted. Callers append ", " after each tuple, and
        ' CheckAndInsertDataIntoCurrentOrder strips the last one.
        Return "(" & productID & ", " & orderDetailID & ", " & orderLinkID & ", " & parentOrderID & ", " & orderNo & ", '" & ReplaceSuitableStringForSQL(productName) & _
                "', " & productSetType & ", " & productDeptID & ", " & printReceiptGroupingDept & ", " & isReturnProduct & ", " & saleMode & ", " & vatType & ", " & isSCDDiscount & " ) "
    End Function

    ''' <summary>
    ''' Buffers VALUES tuples and writes them in one multi-row INSERT. Unless alwaysInsert is set it
    ''' flushes only above 300 buffered rows, so exactly 300 stays buffered. Count and builder are
    ''' reset on every flush, even an empty one.
    ''' </summary>
    Private Shared Sub CheckAndInsertDataIntoCurrentOrder(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, _
                ByVal insertStatement As String, ByVal alwaysInsert As Boolean, ByRef noRow As Integer, ByRef strBuildSQL As StringBuilder)
        Dim doInsert As Boolean
        If alwaysInsert = True Then
            doInsert = True
        Else
            If noRow = 0 Then
                doInsert = False
            ElseIf noRow > 300 Then
                doInsert = True
            Else
                doInsert = False
            End If
        End If
        If doInsert = True Then
            Dim strSQL As String = strBuildSQL.ToString
            ' A forced flush with an empty builder sends no SQL.
            If strSQL <> "" Then
                ' Removes the final ", " appended after the last tuple, so "(..) , (..) , " is
                ' sent as "(..) , (..) " after the INSERT prefix.
                strSQL = insertStatement & Mid(strSQL, 1, Len(strSQL) - 2)
                dbUtil.sqlExecute(strSQL, objCnn)
            End If
            noRow = 0
            strBuildSQL = New StringBuilder
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds CurrentOrder&lt;posComID&gt; as an ordered list of receipt lines. Each written line
    ''' carries a running OrderingNo, and linked lines are placed right after the line that
    ''' references them.
    ''' </summary>
    Private Shared Function GenerateBillDetailGroupingOrderingByProductGroup(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, _
                ByVal groupOfOrderID As String, ByVal posComID As Integer, ByVal printFlexProductInBill As Integer, ByVal getDataFromTempTable As Boolean, ByVal hasReturnOrder As Boolean, _
                ByVal useLockTable As Boolean, ByVal columnNameForProductName As String, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As Integer
        Dim strSQL, strInsertStatement, strGroupOfOrderID, strProductSetTypeList, strColumnSCDDiscount As String
        ' Table names carry posComID so each terminal works in its own tables. Dropping first
        ' clears rows left by an earlier run before the table is recreated empty.
        strSQL = "Drop Table If Exists ProductGroupingData" & posComID & ";"
        dbUtil.sqlExecute(strSQL, objCnn)
        strSQL = "Create Table If Not Exists ProductGroupingData" & posComID & " (ProductID int NOT NULL,  ProductDeptID int, ProductName varchar(100), " & _
                "OrderDetailID int NOT NULL, OrderLinkID int NOT NULL,  ParentOrderID int NOT NULL, ProductSetType int NOT NULL, IsReturnProduct tinyint NOT NULL, SaleMode tinyint, " & _
                " VATType int NOT NULL, IsSCDDiscount tinyint NOT NULL DEFAULT '0'); "
        dbUtil.sqlExecute(strSQL, objCnn)
        strSQL = "Drop Table If Exists CurrentOrder" & posComID & ";"
        dbUtil.sqlExecute(strSQL, objCnn)
        strSQL = "Create Table If Not Exists CurrentOrder" & posComID & " (ProductID int NOT NULL,  OrderDetailID int NOT NULL, OrderLinkID int NOT NULL, " & _
                "ParentOrderID int NOT NULL, OrderingNo int NOT NULL,  ProductName varchar(100) NULL, ProductSetType int NOT NULL, ProductDeptID int NOT NULL, " & _
                " PrintReceiptGroupingDept tinyint NOT NULL, IsReturnProduct tinyint NOT NULl, SaleMode tinyint, " & _
                " VATType int NOT NULL, IsSCDDiscount tinyint NOT NULL DEFAULT '0'); "
        dbUtil.sqlExecute(strSQL, objCnn)
        ' The column order here must match the tuple order produced by
        ' StringForCurrentOrderForGroupingOrderByProductGroup.
        strInsertStatement = "INSERT INTO CurrentOrder" & posComID & "(ProductID, OrderDetailID, OrderLinkID, ParentOrderID, OrderingNo, ProductName, ProductSetType, " & _
                                    "ProductDeptID, PrintReceiptGroupingDept, IsReturnProduct, SaleMode, VATType, IsSCDDiscount) VALUES "
        If groupOfOrderID <> "" Then strGroupOfOrderID = " AND od.OrderDetailID IN (" & groupOfOrderID & ") " Else strGroupOfOrderID = " "
        strProductSetTypeList = "(-13, -6, -4, -2, -1, 0, 1, 3, 4, 6, 7, 8, 9, 10, 11, 12)"
        ' MySQL LOCK TABLES needs every table and every alias used while locked to be listed
        ' separately. That is why the staging and CurrentOrder tables appear both bare and under
        ' their aliases. The lock is taken after the DDL above and released before the final DROP.
        If useLockTable = True Then
            strSQL = "Lock Table OrderDetailANDDiscount" & posComID & " od WRITE, ProductGroupingData" & posComID & " WRITE,  ProductGroupingData" & posComID & " pgd WRITE, ProductDept pd WRITE, ProductGroup pg WRITE, " & _
                    " CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE "
            dbUtil.sqlExecute(strSQL, objCnn)
        End If
        ' Only the Philippines SCD format copies IsSCDDiscount from the source. Other formats
        ' select a literal 0, so the later SELECT on dtTmp1 still yields an IsSCDDiscount column.
        If printReceiptForm = ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount Then
            strColumnSCDDiscount = ", IsSCDDiscount "
        Else
            strColumnSCDDiscount = ", 0 as IsSCDDiscount "
        End If
        ' Copies sale lines (positive amount) into staging flagged IsReturnProduct 0. Zero-amount
        ' lines are never copied, and ProductID 0 lines are left for the separate query at 160.
        strSQL = "Insert INTO ProductGroupingData" & posComID & "(ProductID, ProductDeptID, ProductName, OrderDetailID, OrderLinkID, " & _
                " ParentOrderID, ProductSetType, IsReturnProduct, SaleMode, VATType, IsSCDDiscount) Select Distinct " & _
                "ProductID, ProductDeptID, ProductName, OrderDetailID, OrderLinkID, ParentOrderID, ProductSetType, 0, SaleMode, " & _
                " VATType " & strColumnSCDDiscount & " From OrderDetailANDDiscount" & posComID & " od  Where ProductSetType IN " & strProductSetTypeList & _
                " AND ProductAmount > 0 AND ProductID <> 0 "
        dbUtil.sqlExecute(strSQL, objCnn)
        ' Return lines (negative amount) are staged with flag 1 only when the caller reports
        ' returns exist.
        If hasReturnOrder Then
            strSQL = "Insert INTO ProductGroupingData" & posComID & "(ProductID, ProductDeptID, ProductName, OrderDetailID, OrderLinkID, " & _
                    " ParentOrderID, ProductSetType, IsReturnProduct, SaleMode, VATType, IsSCDDiscount) Select Distinct " & _
                    "ProductID, ProductDeptID, ProductName, OrderDetailID, OrderLinkID, ParentOrderID, ProductSetType, 1, SaleMode, " & _
                    " VATType " & strColumnSCDDiscount & " From OrderDetailANDDiscount" & posComID & " od  Where ProductSetType IN " & strProductSetTypeList & _
                    " AND ProductID <> 0 AND ProductAmount < 0 "
            dbUtil.sqlExecute(strSQL, objCnn)
        End If

        Dim i, j, k, k1, k2, iCount, iCountOrderingNo As Integer
        Dim arrDRFindLinkProduct, arrDRFindSubProduct As DataRow()
        Dim dtTmp, dtTmp1 As DataTable
        Dim sbuildSQL As New StringBuilder
        ' Number of passes: pass 0 handles sale lines and pass 1 handles returns.
        If hasReturnOrder Then
            iCount = 2
        Else
            iCount = 1
        End If
        ' The ordering number and row counter are not reset between passes, so return lines are
        ' numbered after all sale lines.
        iCountOrderingNo = 0
        Dim iCountRow As Integer = 0

        Dim bIsInsert As Boolean
        Dim objProductSetType As Object

        For k = 0 To iCount - 1
            If k = 0 Then
                k1 = 0
                ' The inner join to ProductDept and ProductGroup drops staged rows whose
                ' department or group is missing. The sort puts lines in group order, then
                ' department order, then order detail.
                strSQL = " Select pgd.ProductID, pgd.OrderDetailID, pgd.OrderLinkID, pgd.ParentOrderID, pgd.ProductName,  " & _
                            " pgd.ProductSetType, pd.ProductDeptID, pd.PrintReceiptGroupingDept, pgd.IsReturnProduct, pgd.SaleMode, pgd.VATType, pgd.IsSCDDiscount " & _
                            " From ProductGroupingData" & posComID & " pgd, ProductDept pd, ProductGroup pg  Where pgd.ProductDeptID = pd.ProductDeptID AND " & _
                            "pd.ProductGroupID = pg.ProductGroupID AND  pgd.IsReturnProduct = 0 Order by pg.ProductGroupOrdering ASC, pg.ProductGroupName, " & _
                            "pd.ProductDeptOrdering ASC, pd.ProductDeptName, pgd.OrderDetailID, pgd.SaleMode,  pgd.OrderLinkID, pgd.ParentOrderID "
            Else
                k1 = 1
                strSQL = " Select pgd.ProductID, pgd.OrderDetailID, pgd.OrderLinkID, pgd.ParentOrderID, pgd.ProductName,  " & _
                           " pgd.ProductSetType, pd.ProductDeptID, pd.PrintReceiptGroupingDept, pgd.IsReturnProduct, pgd.SaleMode, pgd.VATType, pgd.IsSCDDiscount " & _
                            " From ProductGroupingData" & posComID & " pgd, ProductDept pd, ProductGroup pg  Where pgd.ProductDeptID = pd.ProductDeptID AND " & _
                            "pd.ProductGroupID = pg.ProductGroupID AND  pgd.IsReturnProduct = 1 Order by pg.ProductGroupOrdering ASC, pg.ProductGroupName, " & _
                            "pd.ProductDeptOrdering ASC, pd.ProductDeptName, pgd.OrderDetailID,  pgd.OrderLinkID, pgd.ParentOrderID "
            End If
            dtTmp = dbUtil.List(strSQL, objCnn)
            If k = 0 Then
                ' Lines with ProductID 0 are collapsed to one row per distinct ProductName,
                ' ProductSetType, SaleMode and VATType, sorted by name. Columns outside the GROUP
                ' BY are not aggregated, so MySQL takes their values from one row of each group.
                strSQL = " Select od.OrderLinkID, od.OrderDetailID, od.ParentOrderID, od.ProductName, od.ProductSetType, SaleMode, VATType " & strColumnSCDDiscount & _
                            " From OrderDetailANDDiscount" & posComID & " od  Where od.ProductID = 0 AND od.ProductAmount >= 0 " & _
                            "Group by ProductName, ProductSetType, SaleMode, VATType Order by ProductName ASC "
            Else
                ' The return pass groups without SaleMode, so returns that differ only by sale
                ' mode merge into one row.
                strSQL = " Select od.OrderLinkID, od.OrderDetailID, od.ParentOrderID, od.ProductName, od.ProductSetType, SaleMode, VATType " & strColumnSCDDiscount & _
                            " From OrderDetailANDDiscount" & posComID & " od  Where od.ProductID = 0 AND od.ProductAmount < 0 " & _
                            "Group by ProductName, ProductSetType, VATType Order by ProductName ASC "
            End If
            dtTmp1 = dbUtil.List(strSQL, objCnn)
            For i = 0 To dtTmp.Rows.Count - 1
                ' Only rows with OrderLinkID 0 start an entry. A row with a nonzero OrderLinkID is
                ' written only when some written row's ParentOrderID points to it. Example: row A
                ' (OrderLinkID 0, ParentOrderID 5) gets number n, and rows B and C with
                ' OrderLinkID 5 get n+1 and n+2.
                If dtTmp.Rows(i).Item("OrderLinkID") = 0 Then
                    iCountRow += 1
                    sbuildSQL.Append(StringForCurrentOrderForGroupingOrderByProductGroup(dtTmp.Rows(i)("ProductID"), dtTmp.Rows(i)("OrderDetailID"), dtTmp.Rows(i)("OrderLinkID"), _
                                dtTmp.Rows(i)("ParentOrderID"), iCountOrderingNo, dtTmp.Rows(i)("ProductName"), dtTmp.Rows(i)("ProductSetType"), dtTmp.Rows(i)("ProductDeptID"), dtTmp.Rows(i)("PrintReceiptGroupingDept"), _
                                k1, dtTmp.Rows(i)("SaleMode"), dtTmp.Rows(i)("VATType"), dtTmp.Rows(i)("IsSCDDiscount")) & ", ")
                    iCountOrderingNo += 1
                    If dtTmp.Rows(i)("ParentOrderID") <> 0 Then
                        ' Searches the same pass's rows, so a sale line links only to sale lines
                        ' and a return line only to return lines.
                        arrDRFindLinkProduct = dtTmp.Select("OrderLinkID = " & dtTmp.Rows(i)("ParentOrderID"))
                        For j = 0 To arrDRFindLinkProduct.Length - 1
                            ' When flexible products are not printed, linked rows of set type -6
                            ' or -1 are skipped, together with anything linked beneath them.
                            If printFlexProductInBill = 1 Then
                                bIsInsert = True
                            Else
                                objProductSetType = arrDRFindLinkProduct(j)("ProductSetType")
                                If objProductSetType = -6 OrElse _
                                   objProductSetType = -1 Then
                                    bIsInsert = False
                                Else
                                    bIsInsert = True
                                End If
                            End If
                            If bIsInsert = True Then
                                iCountRow += 1
                                sbuildSQL.Append(StringForCurrentOrderForGroupingOrderByProductGroup(arrDRFindLinkProduct(j)("ProductID"), arrDRFindLinkProduct(j)("OrderDetailID"), arrDRFindLinkProduct(j)("OrderLinkID"), _
                                            arrDRFindLinkProduct(j)("ParentOrderID"), iCountOrderingNo, arrDRFindLinkProduct(j)("ProductName"), arrDRFindLinkProduct(j)("ProductSetType"), arrDRFindLinkProduct(j)("ProductDeptID"), arrDRFindLinkProduct(j)("PrintReceiptGroupingDept"), _
                                            k1, arrDRFindLinkProduct(j)("SaleMode"), arrDRFindLinkProduct(j)("VATType"), arrDRFindLinkProduct(j)("IsSCDDiscount")) & ", ")
                                iCountOrderingNo += 1
                                ' Follows one further level of links from an included linked row.
                                ' These rows are not filtered by set type, and links below them
                                ' are not followed.
                                If arrDRFindLinkProduct(j)("ParentOrderID") <> 0 Then
                                    arrDRFindSubProduct = dtTmp.Select("OrderLinkID = " & arrDRFindLinkProduct(j)("ParentOrderID"))
                                    For k2 = 0 To arrDRFindSubProduct.Length - 1
                                        sbuildSQL.Append(StringForCurrentOrderForGroupingOrderByProductGroup(arrDRFindSubProduct(k2)("ProductID"), arrDRFindSubProduct(k2)("OrderDetailID"), arrDRFindSubProduct(k2)("OrderLinkID"), _
                                            arrDRFindSubProduct(k2)("ParentOrderID"), iCountOrderingNo, arrDRFindSubProduct(k2)("ProductName"), arrDRFindSubProduct(k2)("ProductSetType"), arrDRFindSubProduct(k2)("ProductDeptID"), arrDRFindSubProduct(k2)("PrintReceiptGroupingDept"), _
                                            k1, arrDRFindSubProduct(k2)("SaleMode"), arrDRFindSubProduct(k2)("VATType"), arrDRFindSubProduct(k2)("IsSCDDiscount")) & ", ")
                                        iCountOrderingNo += 1
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' Flushes only if more than 300 tuples are buffered. Otherwise the tuples carry over
            ' into the ProductID 0 loop.
            CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, strInsertStatement, False, iCountRow, sbuildSQL)
            ' Each ProductID 0 row is written with product ID, department and grouping department
            ' all 0, after every product line of the same pass.
            For i = 0 To dtTmp1.Rows.Count - 1
                iCountRow += 1
                sbuildSQL.Append(StringForCurrentOrderForGroupingOrderByProductGroup(0, dtTmp1.Rows(i)("OrderDetailID"), dtTmp1.Rows(i)("OrderLinkID"), _
                                dtTmp1.Rows(i)("ParentOrderID"), iCountOrderingNo, dtTmp1.Rows(i)("ProductName"), dtTmp1.Rows(i)("ProductSetType"), 0, 0, _
                                            k1, dtTmp1.Rows(i)("SaleMode"), dtTmp1.Rows(i)("VATType"), dtTmp1.Rows(i)("IsSCDDiscount")) & ", ")
                iCountOrderingNo += 1
                If dtTmp1.Rows(i)("ParentOrderID") <> 0 Then
                    ' Linked lines of a ProductID 0 row are looked up among the product rows of
                    ' this pass and written without the set-type filter.
                    arrDRFindLinkProduct = dtTmp.Select("OrderLinkID = " & dtTmp1.Rows(i)("ParentOrderID"))
                    For j = 0 To arrDRFindLinkProduct.Length - 1
                        iCountRow += 1
                        sbuildSQL.Append(StringForCurrentOrderForGroupingOrderByProductGroup(arrDRFindLinkProduct(j)("ProductID"), arrDRFindLinkProduct(j)("OrderDetailID"), arrDRFindLinkProduct(j)("OrderLinkID"), _
                                    arrDRFindLinkProduct(j)("ParentOrderID"), iCountOrderingNo, arrDRFindLinkProduct(j)("ProductName"), arrDRFindLinkProduct(j)("ProductSetType"), arrDRFindLinkProduct(j)("ProductDeptID"), arrDRFindLinkProduct(j)("PrintReceiptGroupingDept"), _
                                    k1, arrDRFindLinkProduct(j)("SaleMode"), arrDRFindLinkProduct(j)("VATType"), arrDRFindLinkProduct(j)("IsSCDDiscount")) & ", ")
                        iCountOrderingNo += 1
                    Next
                End If
            Next
            CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, strInsertStatement, False, iCountRow, sbuildSQL)
        Next
        ' A forced flush writes whatever is still buffered after both passes.
        CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, strInsertStatement, True, iCountRow, sbuildSQL)
        If useLockTable = True Then
            strSQL = "Unlock Tables;"
            dbUtil.sqlExecute(strSQL, objCnn)
        End If
        ' Only the staging table is dropped. CurrentOrder<posComID> stays in place as the result.
        strSQL = "Drop Table If Exists ProductGroupingData" & posComID & ";"
        dbUtil.sqlExecute(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Builds one VALUES tuple. Only productName is quoted and escaped. submitOrderTime is inserted
    ''' as is, so the caller must pass text that is already a valid SQL literal.
    ''' </summary>
    Private Shared Function StringForCurrentOrderForNotGroupingOrder(ByVal orderDetailID As Integer, ByVal orderNo As Integer, ByVal orderLinkID As Integer, ByVal parentOrderID As Integer, _
                ByVal productName As String, ByVal productSetType As Integer, ByVal orderStatus As Integer, ByVal isFlexible As Integer, ByVal saleMode As Integer, _
                ByVal submitOrderTime As String, ByVal isSCDDiscount As Integer) As String
        Return "(" & orderDetailID & ", " & orderNo & ", " & orderLinkID & ", " & parentOrderID & ", '" & ReplaceSuitableStringForSQL(productName) & _
               "', " & productSetType & ", " & orderStatus & ", " & isFlexible & ", " & saleMode & ", " & submitOrderTime & ", " & isSCDDiscount & " ) "
    End Function

    ''' <summary>
    ''' Unlike the product-group tuple, this one puts vatType before productDeptID and adds order
    ''' status and submit time, so it only fits an INSERT whose column list uses this order.
    ''' submitOrderTime is likewise inserted unquoted.
    ''' </summary>
    Private Shared Function StringForCurrentOrderForGroupingOrderByOrderID(ByVal productID As Integer, ByVal orderDetailID As Integer, ByVal orderLinkID As Integer, ByVal parentOrderID As Integer, _
                ByVal orderNo As Integer, ByVal productName As String, ByVal productSetType As Integer, ByVal vatType As Integer, ByVal productDeptID As Integer, ByVal printReceiptGroupingDept As Integer, _
                ByVal isReturnProduct As Integer, ByVal saleMode As Integer, ByVal orderStatusID As Integer, ByVal submitOrderTime As String, ByVal isSCDDiscount As Integer) As String
        Return "(" & productID & ", " & orderDetailID & ", " & orderLinkID & ", " & parentOrderID & ", " & orderNo & ", '" & ReplaceSuitableStringForSQL(productName) & _
               "', " & productSetType & ", " & vatType & ", " & productDeptID & ", " & printReceiptGroupingDept & ", " & isReturnProduct & ", " & saleMode & _
               ", " & orderStatusID & ", " & submitOrderTime & ", " & isSCDDiscount & " ) "
    End Function

End Class
