' Stand-in for the vendor assembly pRoMiSeProgramProperty: reads the shop's program property settings.
Namespace pRoMiSeProgramProperty

    ''' <summary>
    ''' The property list is the DataTable the POS program loads from the program-property table:
    ''' columns PropertyID, ProgramTypeID, PropertyValue (Integer) and PropertyTextValue (String).
    ''' </summary>
    Public Class ProgramPropertyFunction

        Public Enum RewardPointConfigID As Integer
            IsPrintTotalRewardPointInReceipt = 301
        End Enum

        Public Enum PROGRAM_PROPERTY As Integer
            Is_POS_Use_Table_Zone = 20
            Is_Print_QR_Survey = 138
            Is_Not_Print_Delivery_Detail_In_Receipt = 1063
        End Enum

        Public Enum PROGRAM_NAME As Integer
            POS_COMMON = 0
        End Enum

        Public Enum OptionValue As Integer
            Disable_Value = 0
            Enable_Value = 1
        End Enum

        ''' <summary>PropertyValue of the row with this PropertyID and ProgramTypeID; 0 when there is none.</summary>
        Public Shared Function GetProgramPropertyValue(ByVal propertyList As Object, ByVal propertyID As Integer, ByVal programID As Integer) As Integer
            If propertyList Is Nothing Then Return 0
            Dim rows() As DataRow = CType(propertyList, DataTable).Select("PropertyID = " & propertyID & " AND ProgramTypeID = " & programID)
            If rows.Length = 0 Then Return 0
            Return CInt(rows(0)("PropertyValue"))
        End Function

        ''' <summary>PropertyTextValue of the row with this PropertyID (any program type); CStr(defaultValue) when none or null.</summary>
        Public Shared Function GetProgramPropertyTextValue(ByVal propertyList As Object, ByVal propertyID As Integer, ByVal defaultValue As Object) As String
            If propertyList IsNot Nothing Then
                Dim rows() As DataRow = CType(propertyList, DataTable).Select("PropertyID = " & propertyID)
                If rows.Length > 0 AndAlso Not IsDBNull(rows(0)("PropertyTextValue")) Then Return CStr(rows(0)("PropertyTextValue"))
            End If
            Return CStr(defaultValue)
        End Function

        ''' <summary>CInt(values(index)) when index is inside the array and the text is numeric, else defaultValue.</summary>
        Public Shared Function GetPropertyValueFromArray(ByVal values As String(), ByVal index As Integer, ByVal defaultValue As Integer) As Integer
            If index >= 0 AndAlso index < values.Length AndAlso IsNumeric(values(index)) Then Return CInt(values(index))
            Return defaultValue
        End Function

    End Class

    Public Enum ProgramPropertyEnum As Integer
        NotPrintReceiptNoInReprint = 4
        PrintRecordInOrderBookAtFooter = 11
        PrintTableZoneAtTopOfHeader = 20
        ReceiptProductDisplayOption = 21
        PrintDeleteOrderAfterPrintBillDetail = 69
        PrintReprintBillDetailAtFooter = 71
        ExtractMemberTextFileSetting = 82
        PrintQRSurveyInBill = 138
        PrintDeliveryAddressAtFooter = 1063
        ' The stand-in's own number for the shop's receipt-format string; no other property uses it.
        ReceiptFormatSetting = 2001
    End Enum

End Namespace
