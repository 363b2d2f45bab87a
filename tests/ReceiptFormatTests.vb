''' <summary>
''' Checks how ReceiptFormat_Data.SetReceiptFormatPropertyForPrint turns a settings string into
''' fourteen options, where each field position sets the option at the same index of Options. The
''' string is split on commas, or on pipes alone when it holds a pipe; in "3|1,2|2" the text "1,2"
''' is one field that sets nothing, so NotPrintOrderStaffCode keeps its default. Each position is
''' tried alone with both separators: code 2 gives 2 where the option is a type, and code 1 gives -1
''' where it is a Boolean (CInt(True) is -1) but 1 for the buffet time position. Zeros, unknown
''' codes such as 5, 7 or 9, empty text and non-numbers all keep the defaults of a new
''' ReceiptFormat_Data.
''' </summary>
Public Class ReceiptFormatTests

    ' The options in the order of their positions in the settings string.
    Private Shared Function Options(format As ReceiptFormat_Data) As Integer()
        Return New Integer() {format.PrintNoCustomer, CInt(format.NotPrintOrderStaffCode), format.Buffet_PrintTimeForEachBuffetProduct,
            CInt(format.Buffet_PrintEndTimeAtFooter), format.NotPrintRoundingLine, format.PrintCreditCardNoFormat,
            CInt(format.PrintPromotionAuthorizeStaffName), CInt(format.NotPrintVATServiceChargePercent), CInt(format.PrintOpenStaffName),
            CInt(format.PrintCloseComputerName), format.PrintPrefixVATType, CInt(format.PrintCurrentRewardPointInBillDetail),
            CInt(format.PrintCurrentPrepaidAmountInBillDetail), format.ReceiptFormType}
    End Function

    <Fact>
    Public Sub EachCodeSetsTheOptionAtItsOwnPosition()
        Dim codes = New Integer() {2, 1, 1, 1, 2, 1, 1, 1, 1, 1, 2, 1, 1, 2}
        Dim expectedValues = New Integer() {2, -1, 1, -1, 2, 1, -1, -1, -1, -1, 2, -1, -1, 2}
        For position = 0 To codes.Length - 1
            Dim fields(codes.Length - 1) As String
            For i = 0 To fields.Length - 1
                fields(i) = If(i = position, CStr(codes(i)), "0")
            Next
            For Each separator In New String() {",", "|"}
                Dim expected = Options(New ReceiptFormat_Data)
                expected(position) = expectedValues(position)
                Assert.Equal(expected, Options(ReceiptFormat_Data.SetReceiptFormatPropertyForPrint(String.Join(separator, fields))))
            Next
        Next
    End Sub

    <Fact>
    Public Sub PipeInTheTextMakesCommasPartOfAField()
        Dim format = ReceiptFormat_Data.SetReceiptFormatPropertyForPrint("3|1,2|2")
        Assert.Equal(ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNoAndQueue, format.PrintNoCustomer)
        Assert.False(format.NotPrintOrderStaffCode)
        Assert.Equal(ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.PrintAtFirstBuffetProduct, format.Buffet_PrintTimeForEachBuffetProduct)
    End Sub

    <Fact>
    Public Sub EmptyTextAndUnlistedCodesKeepTheDefaults()
        Dim defaults = Options(New ReceiptFormat_Data)
        Assert.Equal(defaults, Options(ReceiptFormat_Data.SetReceiptFormatPropertyForPrint("")))
        Assert.Equal(defaults, Options(ReceiptFormat_Data.SetReceiptFormatPropertyForPrint("9,7,9,5,9,9,9,9,9,9,9,9,9,9")))
        Assert.Equal(defaults, Options(ReceiptFormat_Data.SetReceiptFormatPropertyForPrint("x,,abc")))
    End Sub

End Class
