Imports POSMySQL.POSControl
Imports POSPaymentFunction.POSPayment
Imports POSManagePTTFeature.POSManagePTT

Imports System.Text
Imports MySql.Data.MySqlClient
Imports POSTypeClass

Partial Friend Class PrintReceiptMySQL

    ''' <summary>
    ''' Builds a per-terminal scratch table of receipt lines from OrderDetailAndDiscount{posComID}.
    ''' It reads grouped order rows in one pass for sold items and, when hasReturnOrder is set, a
    ''' second pass for returned items. Each top-level row is written first, followed by its linked
    ''' child rows, so OrderingNo follows the order in which lines will print.
    ''' </summary>
    Private Shared Function GenerateBillDetailGroupingOrderingByOrderDetailID(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String, ByVal posComID As Integer, ByVal printFlexProductInBill As Integer, ByVal getDataFromTempTable As Boolean, ByVal hasReturnOrder As Boolean, ByVal useLockTable As Boolean, ByVal columnNameForProductName As String, ByVal isGroupBySubmitDateTime As Boolean, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As Integer
        Dim strSQL As String

        Dim groupOfOrderIDSQL As String

        If groupOfOrderID <> "" Then
            groupOfOrderIDSQL = " AND od.OrderDetailID IN (" & groupOfOrderID & ") "
        Else
            groupOfOrderIDSQL = " "
        End If

        ' Only real products (ProductID <> 0) whose ProductSetType is in this list are read in the
        ' sale pass. Rows with ProductID 0 bypass this filter through the second half of the
        ' UNION.
        Dim listSetTypeForGroupQuery As String = "(-13, -6, -4, -2, -1, 0, 1, 3, 4, 6, 7, 8, 9, 10, 11, 12)"
        Dim groupByOrderDetailString As String
        Dim groupBySubmitDateTimeString As String, selectSubmitDateTimeString As String
        Dim isInterestedProductSetTypeToPrint As Boolean

        ' The table name carries posComID, so each terminal gets its own scratch table. Dropping
        ' it first guarantees that no rows from an earlier call remain before the new inserts.
        strSQL = "Drop Table If Exists CurrentOrder" & posComID & ";"
        dbUtil.sqlExecute(strSQL, objCnn)
        strSQL = "Create Table If Not Exists CurrentOrder" & posComID & " (ProductID int NOT NULL, " & _
                 " OrderDetailID int NOT NULL, OrderLinkID int NOT NULL, ParentOrderID int NOT NULL, OrderingNo int NOT NULL, " & _
                 " ProductName varchar(100) NULL, " & _
                 " ProductSetType int NOT NULL, " & _
                 "VATType int NOT NULL, " & _
                 "ProductDeptID int NOT NULL, " & _
                 "PrintReceiptGroupingDept tinyint NOT NULL, " & _
                 " IsReturnProduct tinyint NOT NULL, " & _
                 "SaleMode tinyint, " & _
                 "OrderStatusID tinyint, " & _
                 "SubmitOrderDateTime datetime, " & _
                 "IsSCDDiscount tinyint NOT NULL); "
        dbUtil.sqlExecute(strSQL, objCnn)
        ' The column order here must match the argument order given to
        ' StringForCurrentOrderForGroupingOrderByOrderID below. OrderingNo is filled from the
        ' running totalProductAdded counter.
        Dim insertStatement As String = "INSERT INTO CurrentOrder" & posComID & "(ProductID, OrderDetailID, " & _
                 "OrderLinkID, ParentOrderID, OrderingNo, ProductName, ProductSetType, VATType, ProductDeptID, " & _
                 "PrintReceiptGroupingDept, IsReturnProduct, SaleMode, OrderStatusID, SubmitOrderDateTime, IsSCDDiscount) VALUES "
        Dim strTmp As String

        ' LOCK TABLES requires every table, and every alias a later statement uses, to be listed.
        ' That is why CurrentOrder appears both bare and as co. The lock is released at the end
        ' only when it was taken here.
        If useLockTable = True Then
            strSQL = "Lock Table " & _
                     "OrderDetailANDDiscount" & posComID & " od WRITE, " & _
                     "ProductDept pd WRITE, " & _
                     " CurrentOrder" & posComID & " WRITE, " & _
                     "CurrentOrder" & posComID & " co WRITE "
            dbUtil.sqlExecute(strSQL, objCnn)
        End If

        ' With grouping on, the same product submitted at two different times becomes two lines.
        ' Without it, those rows merge into one line that keeps the earliest submit time through
        ' Min().
        If isGroupBySubmitDateTime = True Then
            groupBySubmitDateTimeString = ", SubmitOrderDateTime "
            selectSubmitDateTimeString = ", od.SubmitOrderDateTime "
            groupByOrderDetailString = ", od.SubmitOrderDateTime "
        Else
            groupBySubmitDateTimeString = " "
            selectSubmitDateTimeString = ", Min(od.SubmitOrderDateTime) as SubmitOrderDateTime "
            groupByOrderDetailString = ", od.SubmitOrderDateTime "
        End If

        ' On the Philippines SCD form, IsSCDDiscount is both selected and grouped on, so
        ' discounted and undiscounted lines of the same product stay separate. Other forms select
        ' a constant 0, so the IsSCDDiscount column still exists when rows are read below.
        If printReceiptForm = ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount Then
            groupBySubmitDateTimeString = groupBySubmitDateTimeString & ", od.IsSCDDiscount "
            selectSubmitDateTimeString = selectSubmitDateTimeString & ", od.IsSCDDiscount "
            groupByOrderDetailString = groupByOrderDetailString & ", od.IsSCDDiscount "
        Else
            groupBySubmitDateTimeString = groupBySubmitDateTimeString & " "
            selectSubmitDateTimeString = selectSubmitDateTimeString & ", 0 as IsSCDDiscount "
            groupByOrderDetailString = groupByOrderDetailString & ", 0 as IsSCDDiscount "
        End If

        Dim dtGen As DataTable
        Dim m As Integer
        Dim rowGen As Integer
        Dim condRowGen As Integer
        Dim isReturnProduct As Integer
        Dim totalRowCount As Integer
        Dim totalProductAdded As Integer
        Dim j As Integer
        Dim arrRow() As DataRow, arrRowSet() As DataRow
        Dim k As Integer
        Dim strSQLBuilder As StringBuilder

        ' Pass 0 reads rows with ProductAmount > 0 and pass 1 reads rows with ProductAmount < 0.
        ' Rows with ProductAmount of exactly 0 are never selected.
        If hasReturnOrder = True Then
            condRowGen = 2
        Else
            condRowGen = 1
        End If
        ' The builder and both counters are shared by both passes, so numbering carries on. For
        ' example, three sale lines get OrderingNo 0, 1 and 2, and the first returned line gets 3.
        strSQLBuilder = New StringBuilder
        totalRowCount = 0
        totalProductAdded = 0

        For rowGen = 0 To condRowGen - 1

            If rowGen = 0 Then
                isReturnProduct = 0
                ' The first SELECT joins ProductDept to get PrintReceiptGroupingDept for real
                ' products. The second covers ProductID 0 rows, which have no department join, and
                ' returns 0 for that column. In each group, the smallest OrderDetailID represents
                ' the group.
                strSQL = " Select od.ProductID, " & _
                         "Min(od.OrderDetailID) as OrderDetailID, " & _
                         "od.OrderLinkID, " & _
                         "od.ParentOrderID, " & _
                         "od.ProductName,  " & _
                         "od.ProductSetType, " & _
                         "od.VATType, " & _
                         "od.ProductDeptID, " & _
                         "pd.PrintReceiptGroupingDept, " & _
                         "od.SaleMode, " & _
                         " od.OrderStatusID " & _
                         selectSubmitDateTimeString & _
                         " From " & _
                         "OrderDetailAndDiscount" & posComID & " od, " & _
                         "ProductDept pd " & _
                         " Where " & _
                         "od.ProductDeptID = pd.ProductDeptID AND od.ProductAmount > 0 " & _
                         "AND od.ProductID <> 0 AND " & _
                         " od.ProductSetType IN " & listSetTypeForGroupQuery & " " & _
                         " Group by " & _
                         "od.ProductID, od.ProductName, od.ProductSetType, od.ProductDeptID, " & _
                         "pd.PrintReceiptGroupingDept, " & _
                         " od.SaleMode, od.OrderStatusID " & _
                         groupBySubmitDateTimeString & _
                         ", od.OrderLinkID, od.ParentOrderID, od.VATType " & _
                         " UNION " & _
                         " Select od.ProductID, " & _
                         "Min(od.OrderDetailID) as OrderDetailID, " & _
                         "od.OrderLinkID, " & _
                         "od.ParentOrderID, " & _
                         "od.ProductName,  " & _
                         "od.ProductSetType, " & _
                         "od.VATType, " & _
                         "od.ProductDeptID, 0, od.SaleMode, " & _
                         "od.OrderStatusID " & _
                         selectSubmitDateTimeString & _
                         " From " & _
                         "OrderDetailAndDiscount" & posComID & " od " & _
                         " Where " & _
                         "od.ProductID = 0 AND od.ProductAmount > 0 " & _
                         " Group by " & _
                         "od.ProductID, od.ProductName, od.ProductSetType, od.SaleMode, od.OrderStatusID " & _
                         groupBySubmitDateTimeString & _
                         ", od.OrderLinkID, od.ParentOrderID, od.VATType "
                ' Sorting by the representative OrderDetailID makes top-level lines appear in the
                ' order they were first ordered, because the loop below processes rows in this
                ' order.
                strSQL = strSQL & "Order by OrderDetailID ASC "
            Else
                ' Unlike the sale pass, the first half here applies neither the ProductSetType
                ' list nor a ProductID <> 0 condition. It is limited only by the department join
                ' and a negative amount.
                isReturnProduct = 1
                strSQL = " Select od.ProductID, " & _
                         "Min(od.OrderDetailID) as OrderDetailID, " & _
                         "od.OrderLinkID, " & _
                         "od.ParentOrderID, " & _
                         "od.ProductName, " & _
                         "od.ProductSetType, " & _
                         " od.VATType," & _
                         "od.ProductDeptID, " & _
                         "pd.PrintReceiptGroupingDept, " & _
                         "od.SaleMode, " & _
                         "od.OrderStatusID " & _
                         selectSubmitDateTimeString & _
                         " From " & _
                         "OrderDetailANDDiscount" & posComID & " od, " & _
                         "ProductDept pd " & _
                         " Where " & _
                         "od.ProductDeptID = pd.ProductDeptID AND od.ProductAmount < 0 " & _
                         " Group by " & _
                         "od.ProductID, od.ProductName, od.ProductSetType, od.ProductDeptID, " & _
                         "pd.PrintReceiptGroupingDept, od.SaleMode " & groupBySubmitDateTimeString & _
                         ", od.OrderStatusID, od.OrderLinkID, od.ParentOrderID, od.VATType " & _
                         " UNION " & _
                         " Select od.ProductID, " & _
                         "Min(od.OrderDetailID) as OrderDetailID, " & _
                         "od.OrderLinkID, " & _
                         "od.ParentOrderID, " & _
                         "od.ProductName,  " & _
                         "od.ProductSetType, " & _
                         "od.VATType, " & _
                         "od.ProductDeptID, 0, od.SaleMode, " & _
                         "od.OrderStatusID " & _
                         selectSubmitDateTimeString & _
                         " From " & _
                         "OrderDetailAndDiscount" & posComID & " od " & _
                         " Where " & _
                         "od.ProductID = 0 AND od.ProductAmount < 0 " & _
                         " Group by " & _
                         "od.ProductID, od.ProductName, od.ProductSetType, od.SaleMode " & groupBySubmitDateTimeString & _
                         ", od.OrderLinkID, od.ParentOrderID, od.OrderStatusID, od.VATType "
                strSQL = strSQL & "Order By OrderDetailID ASC "
            End If

            ' dtGen holds this pass's grouped rows. It is walked in order, and it is also searched
            ' with Select to find the child rows of each parent.
            dtGen = dbUtil.List(strSQL, objCnn)
            For m = 0 To dtGen.Rows.Count - 1

                ' Only rows with OrderLinkID 0 start an insertion. Linked rows are written only
                ' when reached through a parent's ParentOrderID, so they always directly follow
                ' that parent. Links are followed at most two levels below a top row.
                If dtGen.Rows(m)("OrderLinkID") = 0 Then
                    ' The NULL keyword or the formatted datetime text is placed directly into the
                    ' VALUES tuple.
                    If IsDBNull(dtGen.Rows(m)("SubmitOrderDateTime")) = True Then
                        strTmp = "NULL"
                    Else
                        strTmp = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(dtGen.Rows(m)("SubmitOrderDateTime"))
                    End If
                    ' totalRowCount counts every tuple appended in both passes and is handed to
                    ' CheckAndInsertDataIntoCurrentOrder together with the builder.
                    totalRowCount = totalRowCount + 1
                    strSQLBuilder.Append(StringForCurrentOrderForGroupingOrderByOrderID(dtGen.Rows(m)("ProductID"), _
                                            dtGen.Rows(m)("OrderDetailID"), _
                                            dtGen.Rows(m)("OrderLinkID"), _
                                            dtGen.Rows(m)("ParentOrderID"), _
                                            totalProductAdded, _
                                            dtGen.Rows(m)("ProductName"), _
                                            dtGen.Rows(m)("ProductSetType"), _
                                            dtGen.Rows(m)("VATType"), _
                                            dtGen.Rows(m)("ProductDeptID"), _
                                            dtGen.Rows(m)("PrintReceiptGroupingDept"), _
                                            isReturnProduct, _
                                            dtGen.Rows(m)("SaleMode"), dtGen.Rows(m)("OrderStatusID"), _
                                            strTmp, _
                                            dtGen.Rows(m)("IsSCDDiscount")) & ", ")
                    totalProductAdded = totalProductAdded + 1

                    ' A nonzero ParentOrderID on this row is the OrderLinkID value shared by its
                    ' child rows in the same pass.
                    If dtGen.Rows(m)("ParentOrderID") <> 0 Then
                        ' The filter is a DataTable expression built by concatenating the numeric
                        ' ID. Every grouped row carrying that link is returned, whichever product
                        ' it is.
                        arrRowSet = dtGen.Select("OrderLinkID = " & dtGen.Rows(m)("ParentOrderID"))

                        For j = 0 To arrRowSet.Length - 1
                            ' When printFlexProductInBill is 1, every child is written. Otherwise
                            ' children with set type -6 or -1 are dropped, and so are their own
                            ' children, because the deeper lookup sits inside this check.
                            If printFlexProductInBill = 1 Then
                                isInterestedProductSetTypeToPrint = True
                            Else
                                Select Case arrRowSet(j)("ProductSetType")
                                    Case -6, -1
                                        isInterestedProductSetTypeToPrint = False
                                    Case Else
                                        isInterestedProductSetTypeToPrint = True
                                End Select
                            End If

                            If isInterestedProductSetTypeToPrint = True Then

                                ' A child takes its submit time from top-level row m, not from its
                                ' own value, so all lines of a set carry the parent's time.
                                If IsDBNull(dtGen.Rows(m)("SubmitOrderDateTime")) = True Then
                                    strTmp = "NULL"
                                Else
                                    strTmp = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(dtGen.Rows(m)("SubmitOrderDateTime"))
                                End If

                                totalRowCount = totalRowCount + 1
                                strSQLBuilder.Append(StringForCurrentOrderForGroupingOrderByOrderID(arrRowSet(j)("ProductID"), _
                                                arrRowSet(j)("OrderDetailID"), _
                                                arrRowSet(j)("OrderLinkID"), _
                                                arrRowSet(j)("ParentOrderID"), _
                                                totalProductAdded, _
                                                arrRowSet(j)("ProductName"), _
                                                arrRowSet(j)("ProductSetType"), _
                                                arrRowSet(j)("VATType"), _
                                                arrRowSet(j)("ProductDeptID"), _
                                                arrRowSet(j)("PrintReceiptGroupingDept"), _
                                                isReturnProduct, _
                                                arrRowSet(j)("SaleMode"), arrRowSet(j)("OrderStatusID"), strTmp, _
                                                arrRowSet(j)("IsSCDDiscount")) & ", ")
                                totalProductAdded = totalProductAdded + 1

                                ' Second level: a child row that itself has a ParentOrderID pulls
                                ' in its own linked rows. These also take row m's submit time, but
                                ' they skip the set-type check applied above.
                                If arrRowSet(j)("ParentOrderID") <> 0 Then
                                    arrRow = dtGen.Select("OrderLinkID = " & arrRowSet(j)("ParentOrderID"))

                                    For k = 0 To arrRow.Length - 1

                                        If IsDBNull(dtGen.Rows(m)("SubmitOrderDateTime")) = True Then
                                            strTmp = "NULL"
                                        Else
                                            strTmp = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(dtGen.Rows(m)("SubmitOrderDateTime"))
                                        End If

                                        totalRowCount = totalRowCount + 1
                                        strSQLBuilder.Append(StringForCurrentOrderForGroupingOrderByOrderID(arrRow(k)("ProductID"), _
                                                        arrRow(k)("OrderDetailID"), _
                                                        arrRow(k)("OrderLinkID"), _
                                                        arrRow(k)("ParentOrderID"), _
                                                        totalProductAdded, _
                                                        arrRow(k)("ProductName"), _
                                                        arrRow(k)("ProductSetType"), _
                                                        arrRow(k)("VATType"), _
                                                        arrRow(k)("ProductDeptID"), _
                                                        arrRow(k)("PrintReceiptGroupingDept"), _
                                                        isReturnProduct, _
                                                        arrRow(k)("SaleMode"), arrRow(k)("OrderStatusID"), strTmp, _
                                                        arrRow(k)("IsSCDDiscount")) & ", ")
                                        totalProductAdded = totalProductAdded + 1
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Runs after each pass with False, so this pass's tuples in the builder are handed
            ' over before the next query runs.
            CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, insertStatement, False, totalRowCount, strSQLBuilder)
        Next

        ' A final call with True after both passes finishes the insertion of whatever the builder
        ' still holds.
        CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, insertStatement, True, totalRowCount, strSQLBuilder)

        ' Unlocks only when the lock was taken at the start, so callers that manage their own
        ' locks are left untouched.
        If useLockTable = True Then
            strSQL = "UnLock Tables;"
            dbUtil.sqlExecute(strSQL, objCnn)
        End If

    End Function

    ''' <summary>
    ''' Looks up the ZoneProperty of the zone a table belongs to and uses it as a sale mode. It
    ''' returns 1 when the table or its zone is not found, or when the property is 0. For example, a
    ''' table in a zone with ZoneProperty 3 gives 3, and an unknown tableID gives 1.
    ''' </summary>
    Public Shared Function GetSaleModeFromTableZoneProperty(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal tableID As Integer) As Integer
        Dim strSQL As String
        Dim dt As DataTable

        ' The inner join through ZoneID means a table whose ZoneID matches no TableZone row yields
        ' no rows and falls back to 1.
        strSQL = "Select tz.ZoneProperty From TableNo t, TableZone tz Where t.TableID = " & tableID & _
                 " AND t.ZoneID = tz.ZoneID "
        dt = dbUtil.List(strSQL, objCnn)

        If dt.Rows.Count = 0 Then
            Return 1
        Else
            If dt.Rows(0)("ZoneProperty") = 0 Then
                Return 1
            Else
                ' Only the first row is read. The column value is converted to Integer by the
                ' function's return type.
                Return dt.Rows(0)("ZoneProperty")
            End If
        End If

    End Function

End Class
