' Builds the receipt header lines that follow the shop heading: the reprint count and its reasons,
' the date with the sale mode, buffet times, receipt and reference numbers, cashier and computer,
' table and customer count, customer or member details, the member tier and the discount staff.
' Every line is appended in turn to the shared arrayPOSReceiptData list through
' PrintReceiptOrder_Data.NewReceiptData, so the order of the steps is the order in which the lines
' are added. The main sub calls the private reason helpers only when a bill-detail print has been
' counted. The pick-transaction routine is separate and rewrites the receipt and reference numbers
' by reference.
Imports POSTypeClass
Imports FrontUtil
Imports POSDBSQLFront
Partial Module POSPrintReceiptModule


	''' <summary>
	''' Settings come from clsVariable.receiptFormat and the clsUtilData shop properties. Staff and
	''' member names are read from the database by ID. A noCustomer of -1 means no customer count is
	''' printed.
	''' </summary>
	Friend Sub InsertReceiptNoAndCustomerDetailIntoDataTable( _
	 ByVal clsVariable As ClassGlobalVariable, ByVal rCloseComputer As DataRow, ByVal printDate As String, ByVal printAtPayBill As Boolean, _
	 ByVal receiptNo As String, _
	 ByVal receiptReferenceNo As String, _
	 ByVal voucherRefNo As String, _
	 ByVal transRefNo As String, _
	 ByVal aotRCCode As String, _
	 ByVal staffCode As String, _
	 ByVal staffFirstName As String, _
	 ByVal openStaffID As Integer, _
	 ByVal customerName As String, _
	 ByVal memberID As Integer, _
	 ByVal staffDiscountID As Integer, _
	 ByVal shopInterFace As ShopType, _
	 ByVal isPrintTableName As Boolean, _
	 ByVal tableNo As String, _
	 ByVal noCustomer As Integer, _
	 ByVal noCustomerWhenOpen As Integer, _
	 ByVal numberPrintBillDetail As Integer, ByVal printBillDetailStaffCode As String, ByVal printBillDetailStaffFirstName As String, _
	 ByVal saleMode As Integer, ByVal dtHistoryOfPrintBillDetail As DataTable, ByVal dtReason As DataTable, _
	 ByVal buffetStartTime As Date, ByVal buffetEndTime As Date, _
	 ByVal isShortFormReceipt As Boolean)


		Dim txtLine, txtModeType As String

		' The reprint header appears only on full receipts with at least one recorded bill-detail
		' print. For example, a count of 2 by staff S01 Ann gives "Print No. 2 By S01 Ann", or
		' "Print No. 2 By Ann" when staff codes are suppressed. The quoted texts are fallbacks
		' passed to GetLanguageText.
		If isShortFormReceipt = False AndAlso numberPrintBillDetail >= 1 Then
			txtLine = POSLanguageFunction.GetLanguageText(24, 10, "Print No.") & " " & numberPrintBillDetail & " " & POSLanguageFunction.GetLanguageText(24, 11, "By") & " "

			If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
				txtLine = txtLine & printBillDetailStaffFirstName
			Else
				txtLine = txtLine & printBillDetailStaffCode & " " & printBillDetailStaffFirstName
			End If
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))

			'Insert reason for print bill detail

			Call InsertPrintBillDetailReasonIntoDataTable(clsVariable, dtHistoryOfPrintBillDetail, dtReason)
		End If

		txtLine = POSLanguageFunction.GetLanguageText(24, 12, "DATE") & " " & printDate

		' Only sale modes 2, 3 and 5 get a label. Any other mode leaves txtModeType empty, which
		' selects the single-text date line below.
		Select Case saleMode
			Case 2
				txtModeType = POSLanguageFunction.GetLanguageText(24, 164, "Take Away")
			Case 3
				txtModeType = POSLanguageFunction.GetLanguageText(24, 165, "Delivery")
			Case 5
				txtModeType = POSLanguageFunction.GetLanguageText(24, 166, "Drive Thru")
			Case Else
				txtModeType = ""
		End Select

		If txtModeType <> "" Then
			' When a mode label exists, the date line uses the five-argument form with the label
			' as its extra text.
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 4, txtLine, "", txtModeType))
		Else
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))
		End If

		'Add Buffet Time
		If isShortFormReceipt = False AndAlso (clsVariable.receiptFormat.Buffet_PrintTimeForEachBuffetProduct = ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.NoPrint _
			Or printAtPayBill = True) And clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 Then

			' A time left at Nothing, the default Date, counts as unset. Both times must be set,
			' or the Time In/Out line is skipped. The outer test needs a full receipt, a shop with
			' HasBuffetFeature non-zero, and either per-product buffet times turned off or
			' printing at pay-bill.
			If (buffetStartTime <> Nothing And buffetEndTime <> Nothing) Then

				txtLine = POSLanguageFunction.GetLanguageText(24, 100, "Time In") & " " & _
								pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(buffetStartTime, clsUtilData.StringFormat_PrintReceiptTime, clsUtilData.CurrentCultureString) & "   " & _
									POSLanguageFunction.GetLanguageText(24, 101, "Time Out") & " " & _
								pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(buffetEndTime, clsUtilData.StringFormat_PrintReceiptTime, clsUtilData.CurrentCultureString)

				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 9, txtLine))
			End If
		End If

		' The RC line depends only on the export type, so it is added even when aotRCCode is
		' empty.
		If clsUtilData.POSExportToOtherSystem.ExportForSystemType = ExportDataToOtherSystemType.ExportToSKPAB Then
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 173, "RC :") & " " & aotRCCode))
		End If
		

		' Each of the three number lines below is skipped when its value is an empty string. The
		' voucher label is fixed English text, not read from the language table.
		If receiptNo <> "" Then
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 13, "Receipt No:") & " " & receiptNo))
		End If

		'If Has ReceiptRefNo then print 
		If receiptReferenceNo <> "" Then
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 95, "Ref.") & " : " & receiptReferenceNo))
		End If

		'If bill has refNo then print 
		If voucherRefNo <> "" Then
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, "Bill Ref.: " & voucherRefNo))
		End If

		' The open-table staff is looked up only when the ID is non-zero and the format asks for
		' it. If no staff row is found, nothing is printed.
		If openStaffID <> 0 And clsVariable.receiptFormat.PrintOpenStaffName = True Then
			Dim dtOpenStaff As DataTable

			dtOpenStaff = POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, openStaffID)
			If dtOpenStaff.Rows.Count > 0 Then
				' NotPrintOrderStaffCode decides name-only or code-plus-name for every staff line
				' built in this sub.
				If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
					txtLine = CStr(dtOpenStaff.Rows(0)("StaffFirstName"))
				Else
					txtLine = dtOpenStaff.Rows(0)("StaffCode") & " " & dtOpenStaff.Rows(0)("StaffFirstName")
				End If
				txtLine = POSLanguageFunction.GetLanguageText(24, 127, "Staff Open Table") & " : " & txtLine
				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))
			End If
		End If

		' At pay-bill, the cashier is the passed staff and the computer name is taken from
		' rCloseComputer. Otherwise, no cashier line is printed and the name comes from the
		' current computer's properties.
		If printAtPayBill = True Then
			If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
				txtLine = staffFirstName
			Else
				txtLine = staffCode & " " & staffFirstName
			End If

			Select Case clsUtilData.POSMainSystemCompany
				Case MainSystemForCompany.QSRThailand
					' For QSRThailand, the cashier text becomes the second text of a line that
					' starts with a hard-coded "POS: ", and PrintCloseComputerName is ignored.
					txtModeType = POSLanguageFunction.GetLanguageText(24, 14, "CASHIER :") & " " & txtLine
					txtLine = "POS: " & rCloseComputer("ComputerName")
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 4, txtLine, "", txtModeType))
				Case Else
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 14, "CASHIER :") & " " & txtLine))
					If clsVariable.receiptFormat.PrintCloseComputerName = True Then
						txtLine = POSLanguageFunction.GetLanguageText(24, 131, "POS:") & " " & rCloseComputer("ComputerName")
						' At this point txtModeType still holds the sale-mode label from the date
						' line, so that label is passed as the second text here.
						arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 4, txtLine, "", txtModeType))
					End If
			End Select
		Else
			Select Case clsUtilData.POSMainSystemCompany
				' For QSRThailand, no computer line is printed when not at pay-bill.
				Case MainSystemForCompany.QSRThailand
				Case Else
					If clsVariable.receiptFormat.PrintCloseComputerName = True Then
						txtLine = POSLanguageFunction.GetLanguageText(24, 131, "POS:") & " " & clsUtilData.POSComputerProperty("ComputerName")
						arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 4, txtLine, "", txtModeType))
					End If
			End Select
		End If


		' Deposit sales skip the whole table, customer and member block. The tier and
		' discount-staff lines further down still apply.
		If Not saleMode = POSTypeClass.SaleMode.Deposit Then
			Dim malayPax As String

			' The Malay format appends the language text for "pax" to every customer count.
			If Not clsVariable.ForMalayformat Then
				malayPax = ""
			Else
				malayPax = " " & POSLanguageFunction.GetLanguageText(24, 161, "pax")
			End If

			If isPrintTableName = True Then

				' Example: table "A5" with noCustomer 4 and noCustomerWhenOpen 3 gives "A5 (4/3)"
				' under the both-counts format and "A5 (4)" by default. The right-side format
				' keeps the table bare and moves the count into the second text.
				If noCustomer <> -1 Then
					Select Case clsVariable.receiptFormat.PrintNoCustomer
						Case ReceiptFormat_Data.PrintCustomerNoType.PrintCustomerNoAndCustomerWhenOpen
							txtLine = tableNo & " " & "(" & noCustomer & "/" & noCustomerWhenOpen & malayPax & ")"
						Case ReceiptFormat_Data.PrintCustomerNoType.PrintCustomerNoAtRightSide
							txtLine = tableNo
						Case Else
							txtLine = tableNo & " " & "(" & noCustomer & malayPax & ")"
					End Select
				Else
					txtLine = tableNo
				End If

				Select Case clsVariable.receiptFormat.PrintNoCustomer
					Case ReceiptFormat_Data.PrintCustomerNoType.PrintCustomerNoAtRightSide
						' When noCustomer is -1, the right-side text stays empty.
						txtModeType = If(noCustomer <> -1, POSLanguageFunction.GetLanguageText(24, 16, "No Customer") & ": " & noCustomer & malayPax, "")
						arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(18, 6, POSLanguageFunction.GetLanguageText(24, 15, "TABLE") & " " & txtLine, "", txtModeType))
					Case Else
						arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 6, POSLanguageFunction.GetLanguageText(24, 15, "TABLE") & " " & txtLine))
				End Select

				' With a table shown, the customer line also needs a non-zero memberID. The line
				' is suppressed when PrintCustomerDetailInBill is non-zero, because the detail
				' block below then prints it, and under the Ponta reward system.
				If Trim(customerName) <> "" And clsUtilData.POSShopProperty("PrintCustomerDetailInBill") = 0 And memberID <> 0 And clsUtilData.POSThirdPartyRewardSystem <> RewardPoint3rdParty.PontaThailand Then
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 17, "Customer") & " : " & customerName))
				End If
			Else
				If noCustomer <> -1 Then	'Only customer when open
					txtLine = CStr(noCustomer)
					If clsVariable.receiptFormat.PrintNoCustomer = ReceiptFormat_Data.PrintCustomerNoType.PrintCustomerNoAndCustomerWhenOpen Then
						txtLine = txtLine & "/" & noCustomerWhenOpen
					End If

					txtLine = txtLine & malayPax
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 16, "No Customer") & " : " & txtLine))
				End If
				' Without a table this line has no memberID test, and its label has no colon.
				If Trim(customerName) <> "" And clsUtilData.POSShopProperty("PrintCustomerDetailInBill") = 0 And clsUtilData.POSThirdPartyRewardSystem <> RewardPoint3rdParty.PontaThailand Then
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 17, "Customer") & " " & customerName))
				End If

			End If

			'---------------------------------------------------------------------------------------------------
			'For Ponta Member Code
			'---------------------------------------------------------------------------------------------------
			If clsUtilData.POSThirdPartyRewardSystem = RewardPoint3rdParty.PontaThailand And memberID <> 0 Then

				Dim dt As DataTable

				' A negative memberID skips the lookup. The card number then falls back to
				' transRefNo and the name to "Ponta Member", which is the same fallback used when
				' the member is not found.
				If memberID > 0 Then
					dt = POSMemberStaff.GetMemberDetail(clsVariable.POSDBUtil, clsVariable.POSConn, memberID)
				Else
					dt = New DataTable
				End If

				If dt.Rows.Count <> 0 Then
					txtLine = CStr(dt.Rows(0)("MemberCode"))
				Else
					txtLine = transRefNo
				End If
				txtLine = "Card No : " & ReturnMemberCodeForPontaForPrintReceipt(txtLine)

				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))

				If memberID < 0 OrElse dt.Rows.Count = 0 Then
					txtLine = "Ponta Member"
				Else
					txtLine = dt.Rows(0)("MemberFirstName") & " " & dt.Rows(0)("MemberLastName")
				End If
				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))
			End If
			'------------------------------------------------------------------------------------------------------

			If clsUtilData.POSShopProperty("PrintCustomerDetailInBill") <> 0 And clsUtilData.POSThirdPartyRewardSystem <> RewardPoint3rdParty.PontaThailand Then
				Dim dt As DataTable

				' With memberID 0 the table stays empty, so only customerName is printed, and only
				' if it is not empty.
				If memberID <> 0 Then
					dt = POSMemberStaff.GetMemberFullDetail(clsVariable.POSDBUtil, clsVariable.POSConn, memberID, POSLanguageFunction.POSLangID)
				Else
					dt = New DataTable
				End If

				txtLine = customerName

				If dt.Rows.Count = 0 Then
					txtLine = customerName
					If txtLine <> "" Then
						arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 17, "Customer") & " " & txtLine))
					End If
				Else
					txtLine = dt.Rows(0)("MemberCode") & " " & dt.Rows(0)("MemberFirstName") & " " & dt.Rows(0)("MemberLastName")
					arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 94, "Member") & ": " & Trim(txtLine)))
				End If

				' Setting 2 adds address lines for a found member. The member detail is fetched
				' again here with the same arguments.
				If clsUtilData.POSShopProperty("PrintCustomerDetailInBill") = 2 And dt.Rows.Count <> 0 Then
					dt = POSMemberStaff.GetMemberFullDetail(clsVariable.POSDBUtil, clsVariable.POSConn, memberID, POSLanguageFunction.POSLangID)

					If dt.Rows.Count > 0 Then

						If Not IsDBNull(dt.Rows(0)("MemberAddress1")) Then
							txtLine = dt.Rows(0)("MemberAddress1")
							arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, txtLine))
						End If

						txtLine = ""
						If Not IsDBNull(dt.Rows(0)("MemberAddress2")) Then
							txtLine = dt.Rows(0)("MemberAddress2")
						End If

						If Not IsDBNull(dt.Rows(0)("MemberCity")) Then
							txtLine = txtLine & " " & dt.Rows(0)("MemberCity")
						End If

						If Not IsDBNull(dt.Rows(0)("ProvinceName")) Then
							txtLine = txtLine & " " & dt.Rows(0)("ProvinceName")
						End If

						If Not IsDBNull(dt.Rows(0)("MemberZipCode")) Then
							txtLine = txtLine & " " & dt.Rows(0)("MemberZipCode")
						End If

						' A line made only of spaces, when every part was null, is not added.
						If Trim(txtLine) <> "" Then
							arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))
						End If
					End If
				End If

			End If
		End If

		' The tier line needs only a non-zero memberID and the member-group feature. It applies to
		' deposits and short-form receipts too, and an empty group name is skipped.
		If memberID <> 0 And clsUtilData.POSMembershipFeature = MembershipFeatureType.MemberGroup Then

			txtLine = POSMemberStaff.GetMemberGroupNameFromMemberID(clsVariable.POSDBUtil, clsVariable.POSConn, memberID)
			If txtLine <> "" Then
				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, POSLanguageFunction.GetLanguageText(24, 167, "Tier :") & " " & txtLine))
			End If
		End If

		' The discount staff is printed only on full receipts, and only if the staff row exists.
		If staffDiscountID <> 0 And Not isShortFormReceipt Then
			Dim dtStaffDetail As DataTable

			dtStaffDetail = POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, staffDiscountID)
			If dtStaffDetail.Rows.Count > 0 Then
				If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
					txtLine = CStr(dtStaffDetail.Rows(0)("StaffFirstName"))
				Else
					txtLine = dtStaffDetail.Rows(0)("StaffCode") & " " & dtStaffDetail.Rows(0)("StaffFirstName")
				End If
				txtLine = POSLanguageFunction.GetLanguageText(24, 18, "Staff :") & " " & txtLine
				arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, txtLine))
			End If
		End If
	End Sub

	''' <summary>
	''' Adds one line: the label, with the count passed as its second value.
	''' </summary>
	Friend Sub InsertNumberOfPrintBillDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal noOfPrintBillDetail As Integer)
		Dim txtLine As String
		txtLine = POSLanguageFunction.GetLanguageText(24, 19, "จำนวนของใบลองบิล")
		arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 4, txtLine, "", noOfPrintBillDetail))
	End Sub

	''' <summary>
	''' Only the first history row's HistoryNote is used. A null note becomes empty, and the helper
	''' then adds no lines.
	''' </summary>
	Private Sub InsertPrintBillDetailReasonIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal dtHistoryOfPrintBillDetail As DataTable, ByVal dtReason As DataTable)
		Dim txtReason As String

		'Add Reason of Print Bill Detail

		If dtHistoryOfPrintBillDetail.Rows.Count = 0 Then Exit Sub

		If Not IsDBNull(dtHistoryOfPrintBillDetail.Rows(0)("HistoryNote")) Then
			txtReason = CStr(dtHistoryOfPrintBillDetail.Rows(0)("HistoryNote"))
		Else
			txtReason = ""
		End If

		Call InsertReasonAtHeaderIntoDataTable(clsVariable, txtReason)
	End Sub


	''' <summary>
	''' Splits the reasons on commas. The first piece is prefixed with the reason label, and later
	''' pieces are indented by nine spaces. For example, "Wrong item,Late" gives two lines. The
	''' pieces are not trimmed.
	''' </summary>
	Private Sub InsertReasonAtHeaderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal allReasonText As String)
		Dim txtLine As String
		Dim i As Integer
		' Declaring the array with bound -1 makes it empty, so blank or whitespace-only text
		' leaves Length at 0 and the loop adds nothing.
		Dim arrayReasonText(-1) As String

		If Trim(allReasonText) <> "" Then
			arrayReasonText = Split(allReasonText, ",")
		End If

		For i = 0 To arrayReasonText.Length - 1
			If i = 0 Then
				txtLine = POSLanguageFunction.GetLanguageText(24, 20, "เหตุผล :")
			Else
				txtLine = "         "
			End If

			txtLine = txtLine & arrayReasonText(i)
			arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, txtLine))
		Next

	End Sub

	''' <summary>
	''' This runs only when POS2ReceiptAccountType is 4. Otherwise, and when no pick-transaction
	''' receipt number is found, both ByRef arguments are left unchanged. Reading ReceiptID needs
	''' dtBillDetail to have at least one row.
	''' </summary>
	Friend Sub CreateReceiptAndReferenceNoForPickTransactionToSecondDB(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal dtBillDetail As DataTable, _
	 ByRef transactionReceiptNo As String, _
	 ByRef referenceNo As String)

		Dim receiptNoFromTempPickTransactionMaster As String

		If clsUtilData.POS2ReceiptAccountType <> 4 Then Exit Sub

		receiptNoFromTempPickTransactionMaster = PrintReceiptMySQL.GetPickTransactionReceiptNo(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)

		If receiptNoFromTempPickTransactionMaster <> "" Then

			' The pick-transaction receipt number replaces the caller's receipt number. The last
			' digits of the bill's ReceiptID are then appended to referenceNo in brackets.
			transactionReceiptNo = receiptNoFromTempPickTransactionMaster

			receiptNoFromTempPickTransactionMaster = CStr(dtBillDetail.Rows(0)("ReceiptID"))
			' Mid starting at Len-3 keeps the last four characters. For example, "1230045" becomes
			' "0045".
			If Len(receiptNoFromTempPickTransactionMaster) > 4 Then

				'Get only four digit for the end
				receiptNoFromTempPickTransactionMaster = Mid(receiptNoFromTempPickTransactionMaster, Len(receiptNoFromTempPickTransactionMaster) - 3)
			End If

			' CInt drops leading zeros, so "0045" becomes "45" and referenceNo "R1" becomes "R1
			' [45]". A non-numeric tail is appended as it is.
			If IsNumeric(receiptNoFromTempPickTransactionMaster) Then
				receiptNoFromTempPickTransactionMaster = CStr(CInt(receiptNoFromTempPickTransactionMaster))
			End If
			referenceNo = referenceNo & " " & "[" & receiptNoFromTempPickTransactionMaster & "]"

		End If
	End Sub
End Module
