''' <summary>
''' Holds the print options for a receipt. The shared SetReceiptFormatPropertyForPrint builds an
''' instance from a text of integer codes separated by "|" or ",". Each PROPERTY_ constant is a
''' position in that split array, and each code read from it is mapped to an enum value or a
''' Boolean. Codes outside the known cases fall back to the same option as the field initializers.
''' An empty text returns an instance with all fields at their defaults.
''' </summary>
Public Class ReceiptFormat_Data

    Public Enum PrintCustomerNoType As Integer
        PrintCustomerNo = 0
        NotPrintCustomerNo = 1
        PrintCustomerNoAndCustomerWhenOpen = 2
        NotPrintCustomerNoAndQueue = 3
        PrintCustomerNoAtRightSide = 4
    End Enum
    Public Enum BuffetPrintTimeBuffetProductType As Integer
        NoPrint = 0
        PrintInEachBuffetProduct = 1
        PrintAtFirstBuffetProduct = 2
    End Enum
    Public Enum NotPrintRoundingLineType As Integer
        PrintAllRoundingLine = 0
        PrintOnlyBeforeRounding = 1
        NotPrintAllRoundingLine = 2
    End Enum
    Public Enum PrintCreditCardNoType As Integer
        PrintXXXX = 0
        PrintAllCreditCardNo = 1
    End Enum

    Public Enum PrintVATType As Integer
        NotPrint = 0
        PrintPrefixVATType = 1
        PrintVATTypeAfterPrice = 2
    End Enum

    Public Enum ReceiptPrintFormType As Integer
        DefaultForm = 0
        PDS_PrintSalePriceIncludeExcludeVATAndSC = 1
        Philippines_SCDDiscount = 2
    End Enum


    ''' <summary>
    ''' Initializers give the defaults returned for empty input. Each one matches the Case Else or
    ''' False branch of the parser.
    ''' </summary>
    Public PrintNoCustomer As PrintCustomerNoType = PrintCustomerNoType.PrintCustomerNo
    Public NotPrintOrderStaffCode As Boolean = False
    Public Buffet_PrintTimeForEachBuffetProduct As BuffetPrintTimeBuffetProductType = BuffetPrintTimeBuffetProductType.NoPrint
    Public Buffet_PrintEndTimeAtFooter As Boolean = False
    Public NotPrintRoundingLine As NotPrintRoundingLineType = NotPrintRoundingLineType.PrintAllRoundingLine
    Public PrintCreditCardNoFormat As PrintCreditCardNoType = PrintCreditCardNoType.PrintXXXX
    Public PrintPromotionAuthorizeStaffName As Boolean = False
    Public NotPrintVATServiceChargePercent As Boolean = False
    Public PrintOpenStaffName As Boolean = False
    Public PrintCloseComputerName As Boolean = False
    Public PrintPrefixVATType As PrintVATType = PrintVATType.NotPrint
    Public NotPrintVATPercent As Boolean
    Public NotPrintServiceChargePercent As Boolean
    Public PrintCurrentRewardPointInBillDetail As Boolean
    Public PrintCurrentPrepaidAmountInBillDetail As Boolean
    Public ReceiptFormType As ReceiptPrintFormType = ReceiptPrintFormType.DefaultForm

    ''' <summary>
    ''' Positions 0 to 13 in the split format text, one per option. For example, "1|0|2" sets
    ''' position 0 to NotPrintCustomerNo, leaves position 1 (order staff code) printed, and sets
    ''' position 2 to PrintAtFirstBuffetProduct.
    ''' </summary>
    Public Const PROPERTY_NOTPRINT_NOCUSTOMER As Integer = 0
    Public Const PROPERTY_NOTPRINT_ORDERSTAFFCODE As Integer = 1
    Public Const PROPERTY_PRINTBEGINENDTIME_FORBUFFETPRODUCT As Integer = 2
    Public Const PROPERTY_PRINTENDTIME_ATFOOTER As Integer = 3
    Public Const PROPERTY_NOTPRINT_ROUNDINGLINE As Integer = 4
    Public Const PROPERTY_PRINTCREDITCARDNOFORMAT As Integer = 5
    Public Const PROPERTY_PRINTPROMOTION_AUTHORIZEBY As Integer = 6
    Public Const PROPERTY_NOTPRINTVATSERVICECHARGEPERCENT As Integer = 7

    Public Const PROPERTY_PRINTOPENSTAFF As Integer = 8
    Public Const PROPERTY_PRINTCLOSECOMPUTER As Integer = 9
    Public Const PROPERTY_PRINTVATTYPE As Integer = 10
    Public Const PROPERTY_PRINTCURRENTREWARDPOINT_BILLDETAIL As Integer = 11
    Public Const PROPERTY_PRINTCURRENTPREPAID_BILLDETAIL As Integer = 12
    Public Const PROPERTY_PRINTRECEIPTFORM As Integer = 13

    Public Shared Function SetReceiptFormatPropertyForPrint(ByVal receiptFormatText As String) As ReceiptFormat_Data

        Dim returnValue As ReceiptFormat_Data = New ReceiptFormat_Data
        Dim propertyArray() As String
        Dim propertyValue As Integer

        ' An empty text is not split, and the new instance is returned unchanged.
        If receiptFormatText = "" Then
            Return returnValue
        End If

        ' "|" takes priority. When both separators appear, only "|" splits, so "1,2|3" gives the
        ' items "1,2" and "3".
        If InStr(receiptFormatText, "|") > 0 Then
            propertyArray = Split(receiptFormatText, "|")
        Else
            propertyArray = Split(receiptFormatText, ",")
        End If

        ' Every read passes 0 as the last argument, and every mapping below treats 0 the same as
        ' the default option.
        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_NOTPRINT_NOCUSTOMER, 0)
        ' Codes 1 to 4 map one-to-one onto the enum. Anything else, including 0, means
        ' PrintCustomerNo.
        Select Case propertyValue
            Case 1
                returnValue.PrintNoCustomer = PrintCustomerNoType.NotPrintCustomerNo
            Case 2
                returnValue.PrintNoCustomer = PrintCustomerNoType.PrintCustomerNoAndCustomerWhenOpen
            Case 3
                returnValue.PrintNoCustomer = PrintCustomerNoType.NotPrintCustomerNoAndQueue
            Case 4
                returnValue.PrintNoCustomer = PrintCustomerNoType.PrintCustomerNoAtRightSide
            Case Else
                returnValue.PrintNoCustomer = PrintCustomerNoType.PrintCustomerNo
        End Select

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_NOTPRINT_ORDERSTAFFCODE, 0)
        ' Only code 1 sets True; any other value leaves the False from the initializer.
        If propertyValue = 1 Then
            returnValue.NotPrintOrderStaffCode = True
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTBEGINENDTIME_FORBUFFETPRODUCT, 0)
        ' Code 1 prints the time on every buffet product and code 2 only on the first. Other codes
        ' mean NoPrint.
        Select Case propertyValue
            Case 1
                returnValue.Buffet_PrintTimeForEachBuffetProduct = BuffetPrintTimeBuffetProductType.PrintInEachBuffetProduct
            Case 2
                returnValue.Buffet_PrintTimeForEachBuffetProduct = BuffetPrintTimeBuffetProductType.PrintAtFirstBuffetProduct
            Case Else
                returnValue.Buffet_PrintTimeForEachBuffetProduct = BuffetPrintTimeBuffetProductType.NoPrint
        End Select

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTENDTIME_ATFOOTER, 0)
        If propertyValue = 1 Then
            returnValue.Buffet_PrintEndTimeAtFooter = True
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_NOTPRINT_ROUNDINGLINE, 0)
        ' Code 1 keeps only the line before rounding and code 2 drops all rounding lines. Other
        ' codes print all of them.
        Select Case propertyValue
            Case 1
                returnValue.NotPrintRoundingLine = NotPrintRoundingLineType.PrintOnlyBeforeRounding
            Case 2
                returnValue.NotPrintRoundingLine = NotPrintRoundingLineType.NotPrintAllRoundingLine
            Case Else
                returnValue.NotPrintRoundingLine = NotPrintRoundingLineType.PrintAllRoundingLine
        End Select

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTCREDITCARDNOFORMAT, 0)
        ' Only code 1 prints the full card number; any other code selects the PrintXXXX format.
        Select Case propertyValue
            Case 1
                returnValue.PrintCreditCardNoFormat = PrintCreditCardNoType.PrintAllCreditCardNo
            Case Else
                returnValue.PrintCreditCardNoFormat = PrintCreditCardNoType.PrintXXXX
        End Select

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTPROMOTION_AUTHORIZEBY, 0)
        ' Unlike the earlier flags, this and the following Boolean options are set in both
        ' branches, which gives the same result as the False initializer.
        If propertyValue = 1 Then
            returnValue.PrintPromotionAuthorizeStaffName = True
        Else
            returnValue.PrintPromotionAuthorizeStaffName = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_NOTPRINTVATSERVICECHARGEPERCENT, 0)
        If propertyValue = 1 Then
            returnValue.NotPrintVATServiceChargePercent = True
        Else
            returnValue.NotPrintVATServiceChargePercent = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTOPENSTAFF, 0)
        If propertyValue = 1 Then
            returnValue.PrintOpenStaffName = True
        Else
            returnValue.PrintOpenStaffName = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTCLOSECOMPUTER, 0)
        If propertyValue = 1 Then
            returnValue.PrintCloseComputerName = True
        Else
            returnValue.PrintCloseComputerName = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTVATTYPE, 0)
        ' The field named PrintPrefixVATType holds a PrintVATType value. Code 1 selects the prefix
        ' style and code 2 prints the VAT type after the price; other codes mean NotPrint.
        Select Case propertyValue
            Case 1
                returnValue.PrintPrefixVATType = PrintVATType.PrintPrefixVATType
            Case 2
                returnValue.PrintPrefixVATType = PrintVATType.PrintVATTypeAfterPrice

            Case Else
                returnValue.PrintPrefixVATType = PrintVATType.NotPrint
        End Select

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTCURRENTREWARDPOINT_BILLDETAIL, 0)
        If propertyValue = 1 Then
            returnValue.PrintCurrentRewardPointInBillDetail = True
        Else
            returnValue.PrintCurrentRewardPointInBillDetail = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTCURRENTPREPAID_BILLDETAIL, 0)
        If propertyValue = 1 Then
            returnValue.PrintCurrentPrepaidAmountInBillDetail = True
        Else
            returnValue.PrintCurrentPrepaidAmountInBillDetail = False
        End If

        propertyValue = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(propertyArray, PROPERTY_PRINTRECEIPTFORM, 0)
        ' Code 1 selects the PDS form and code 2 the Philippines SCD discount form. Any other code
        ' keeps DefaultForm.
        Select Case propertyValue
            Case 1
                returnValue.ReceiptFormType = ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
            Case 2
                returnValue.ReceiptFormType = ReceiptPrintFormType.Philippines_SCDDiscount
            Case Else
                returnValue.ReceiptFormType = ReceiptPrintFormType.DefaultForm
        End Select

        Return returnValue

    End Function


End Class
