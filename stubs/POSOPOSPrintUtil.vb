' Stand-in for the vendor assembly POSOPOSPrintUtil: fixed-width receipt text layouts sent to the OPOS receipt printer.
Namespace POSOPOSPrintUtil

    ''' <summary>Every layout builds line(s) of printer.RecLineChars characters (half for double size) and sends each
    ''' to the receipt station (2). Code page, font group, underline and bold do not change plain text output.
    ''' Column grid: amount to 15 %, middle amount right-aligned at 75 %, right amount at the line end.</summary>
    Public Class ReceiptPrintUtil

        Private Shared Function LineWidth(printer As FrontUtil.OPOSPrinter, isDoubleSize As Boolean) As Integer
            Return If(isDoubleSize, printer.RecLineChars \ 2, printer.RecLineChars)
        End Function

        Private Shared Sub Send(printer As FrontUtil.OPOSPrinter, line As String)
            printer.PrintNormal(2, line & vbLf)
        End Sub

        ''' <summary>Exactly width characters: leftPart cut/padded, then rightPart (cut to width) at the end.</summary>
        Private Shared Function LR(leftPart As String, rightPart As String, width As Integer) As String
            rightPart = Left(rightPart, width)
            Return Left(leftPart, width - rightPart.Length).PadRight(width - rightPart.Length) & rightPart
        End Function

        ''' <summary>Word wrap to width characters; longer words are broken.</summary>
        Private Shared Function Wrap(text As String, width As Integer) As List(Of String)
            Return PrintUtilNET.TextWrap.Lines(text, width, Function(part) part.Length)
        End Function

        Public Shared Sub PrintLeft(printer As FrontUtil.OPOSPrinter, text As String, codePage As Integer, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Send(printer, Left(text, LineWidth(printer, isDoubleSize)))
        End Sub

        Public Shared Sub PrintRight(printer As FrontUtil.OPOSPrinter, text As String, codePage As Integer, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Send(printer, LR("", text, LineWidth(printer, isDoubleSize)))
        End Sub

        Public Shared Sub PrintInCenter(printer As FrontUtil.OPOSPrinter, text As String, codePage As Integer, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            text = Left(text, width)
            Send(printer, Space((width - text.Length) \ 2) & text)
        End Sub

        Public Shared Sub PrintAcrossPage(printer As FrontUtil.OPOSPrinter, text As String, codePage As Integer, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            For Each line As String In Wrap(text, LineWidth(printer, isDoubleSize))
                Send(printer, line)
            Next
        End Sub

        ''' <summary>Name (cut), middle amount right-aligned at 75 %, right amount at the end.</summary>
        Public Shared Sub PrintIn3Column(printer As FrontUtil.OPOSPrinter, codePage As Integer, leftText As String, centerText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            Send(printer, LR(LR(leftText, " " & centerText, width * 3 \ 4), " " & rightText, width))
        End Sub

        ''' <summary>Amount, name, price.</summary>
        Public Shared Sub PrintIn3ColumnAmountFirst(printer As FrontUtil.OPOSPrinter, codePage As Integer, leftText As String, centerText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            Send(printer, LR(LR(leftText & " ", "", width * 15 \ 100) & centerText, " " & rightText, width))
        End Sub

        ''' <summary>Amount, name (cut), unit price, price; flag is not used.</summary>
        Public Shared Sub PrintIn4ColumnAmountFirst(printer As FrontUtil.OPOSPrinter, codePage As Integer, nameText As String, leftText As String, centerText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean, flag As Boolean)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            Send(printer, LR(LR(LR(leftText & " ", "", width * 15 \ 100) & nameText, " " & centerText, width * 3 \ 4), " " & rightText, width))
        End Sub

        ''' <summary>cutOff: left wraps beside the right text (on the first line); otherwise left wraps across the
        ''' line and the right text goes at the end of its last line, or on a line of its own when it does not fit.</summary>
        Public Shared Sub PrintLeftRightAcrossPage(printer As FrontUtil.OPOSPrinter, codePage As Integer, leftText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean, Optional cutOff As Boolean = False)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            Dim right As String = Left(" " & rightText, width)
            Dim lines As List(Of String) = Wrap(leftText, If(cutOff, width - right.Length, width))
            Dim row As Integer = If(cutOff, 0, lines.Count - 1)
            If Not cutOff AndAlso lines(row).Length + right.Length > width Then
                lines.Add("")
                row += 1
            End If
            For i As Integer = 0 To lines.Count - 1
                Send(printer, If(i = row, LR(lines(i), right, width), lines(i)))
            Next
        End Sub

        Public Shared Sub PrintLeftRight(printer As FrontUtil.OPOSPrinter, codePage As Integer, leftText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Send(printer, LR(leftText, " " & rightText, LineWidth(printer, isDoubleSize)))
        End Sub

        ''' <summary>Left text ending at the middle of the line, right text starting there.</summary>
        Public Shared Sub PrintLeftRightMiddle(printer As FrontUtil.OPOSPrinter, codePage As Integer, leftText As String, rightText As String, fontGroupSize As Integer, isUnderLine As Boolean, isBold As Boolean, isDoubleSize As Boolean)
            Dim width As Integer = LineWidth(printer, isDoubleSize)
            Send(printer, LR("", leftText & " ", width \ 2) & Left(rightText, width - width \ 2))
        End Sub

        Public Shared Sub PrintDoubleDotLineAcrossPage(printer As FrontUtil.OPOSPrinter)
            Send(printer, New String("="c, printer.RecLineChars))
        End Sub

        Public Shared Sub PrintDotLineAcrossPage(printer As FrontUtil.OPOSPrinter)
            Send(printer, New String("-"c, printer.RecLineChars))
        End Sub

        Public Shared Sub FeedPrinterPaper(printer As FrontUtil.OPOSPrinter, noOfLine As Integer)
            For i As Integer = 1 To noOfLine
                Send(printer, "")
            Next
        End Sub

        ''' <summary>The logo is stored in the printer; the text output shows a marker.</summary>
        Public Shared Sub PrintBitmapLogo(printer As FrontUtil.OPOSPrinter)
            Send(printer, "[LOGO]")
        End Sub

        Public Shared Sub FeedAndCutPaper(printer As FrontUtil.OPOSPrinter)
            FeedPrinterPaper(printer, 3)
            Send(printer, "[CUT]")
        End Sub

        Public Shared Sub SetPrintThaiFont(printer As FrontUtil.OPOSPrinter, codePage As Integer)
            ' Nothing to select: the stand-in printer writes UTF-8 text.
        End Sub

        Public Shared Function IsOPOSPrinterReady(printer As FrontUtil.OPOSPrinter) As Boolean
            Return printer IsNot Nothing AndAlso printer.Claimed AndAlso printer.DeviceEnabled
        End Function

        ''' <summary>isDoubleSize halves the line.</summary>
        Public Shared Function IsTextFitInOneLine(printer As FrontUtil.OPOSPrinter, codePage As Integer, text As String, isDoubleSize As Boolean) As Boolean
            Return text.Length <= LineWidth(printer, isDoubleSize)
        End Function

    End Class

End Namespace
