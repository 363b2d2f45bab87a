' Stand-in for the vendor assembly PrintUtilNET: draws receipt text, rules and images on a Graphics whose PageUnit is Millimeter.
Imports ZXing

Namespace PrintUtilNET

    ''' <summary>Word wrap shared by the page and the OPOS layouts: measure gives a text's width in the unit of width.</summary>
    Friend Class TextWrap
        Friend Shared Function Lines(text As String, width As Single, measure As Func(Of String, Single)) As List(Of String)
            Dim result As New List(Of String)
            Dim current As String = ""
            For Each word As String In text.Split(" "c)
                Dim candidate As String = If(current = "", word, current & " " & word)
                If measure(candidate) <= width Then
                    current = candidate
                    Continue For
                End If
                If current <> "" Then result.Add(current)
                ' A word longer than a line is broken into the longest pieces that fit (at least one character).
                While word.Length > 1 AndAlso measure(word) > width
                    Dim n As Integer = word.Length - 1
                    While n > 1 AndAlso measure(word.Substring(0, n)) > width
                        n -= 1
                    End While
                    result.Add(word.Substring(0, n))
                    word = word.Substring(n)
                End While
                current = word
            Next
            result.Add(current)
            Return result
        End Function
    End Class

    ''' <summary>All X, Y and widths are millimetres. Functions return the Y below what they printed.
    ''' Column grid of the multi-column rows: amount 0-15 %, name to 55 %, middle amount right-aligned at 75 %, right amount at the right edge.</summary>
    Public Class PritUtilNET

        Private Shared ReadOnly Fmt As StringFormat = CreateFormat()

        Private Shared Function CreateFormat() As StringFormat
            Dim f As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            Return f
        End Function

        ' Text is measured and drawn with PageUnit Point (mm converted): Mono's libgdiplus places and measures
        ' text in points whatever PageUnit says; .NET gives the same result.
        Private Const PointsPerMm As Single = 72 / 25.4F

        Private Shared Function TextWidth(g As Graphics, font As Font, text As String) As Single
            Dim unit As GraphicsUnit = g.PageUnit
            g.PageUnit = GraphicsUnit.Point
            TextWidth = g.MeasureString(text, font, PointF.Empty, Fmt).Width / PointsPerMm
            g.PageUnit = unit
        End Function

        Private Shared Sub Draw(g As Graphics, font As Font, text As String, x As Single, y As Single, Optional brush As Brush = Nothing)
            Dim unit As GraphicsUnit = g.PageUnit
            g.PageUnit = GraphicsUnit.Point
            g.DrawString(text, font, If(brush, Brushes.Black), x * PointsPerMm, y * PointsPerMm, Fmt)
            g.PageUnit = unit
        End Sub

        Private Shared Sub DrawRight(g As Graphics, font As Font, text As String, rightX As Single, y As Single, Optional brush As Brush = Nothing)
            Draw(g, font, text, rightX - TextWidth(g, font, text), y, brush)
        End Sub

        ''' <summary>Advance of noOfLine lines.</summary>
        Private Shared Function LineAdvance(g As Graphics, font As Font, noOfLine As Decimal) As Single
            Return font.GetHeight(g) * noOfLine
        End Function

        ''' <summary>Word wrap to width mm; words longer than a line are broken.</summary>
        Private Shared Function Wrap(g As Graphics, font As Font, text As String, width As Single) As String()
            Return TextWrap.Lines(text, width, Function(part) TextWidth(g, font, part)).ToArray()
        End Function

        ''' <summary>Draws the lines one below the other from y; returns the Y below them.</summary>
        Private Shared Function DrawLines(g As Graphics, font As Font, lines As String(), x As Single, y As Single, brush As Brush, noOfLine As Decimal) As Single
            For Each line As String In lines
                Draw(g, font, line, x, y, brush)
                y += LineAdvance(g, font, noOfLine)
            Next
            Return y
        End Function

        Public Shared Sub PrintLeft(g As Graphics, font As Font, text As String, x As Integer, y As Single, Optional brush As Brush = Nothing)
            Draw(g, font, text, x, y, brush)
        End Sub

        Public Shared Sub PrintRight(g As Graphics, font As Font, text As String, rightX As Integer, y As Single, Optional brush As Brush = Nothing)
            DrawRight(g, font, text, rightX, y, brush)
        End Sub

        Public Shared Sub PrintInCenter(g As Graphics, font As Font, text As String, leftX As Integer, rightX As Integer, y As Single)
            Draw(g, font, text, leftX + (rightX - leftX - TextWidth(g, font, text)) / 2, y)
        End Sub

        ''' <summary>Underscores about as wide as text, to be drawn over it.</summary>
        Public Shared Function UnderLineText(g As Graphics, font As Font, text As String) As String
            Return New String("_"c, CInt(Math.Ceiling(TextWidth(g, font, text) / TextWidth(g, font, "_"))))
        End Function

        Public Shared Function NextLine(g As Graphics, font As Font, y As Single, noOfLine As Decimal) As Single
            Return y + font.GetHeight(g) * noOfLine
        End Function

        ''' <summary>Name (wrapped to 55 %), middle amount and right amount on its first line; offset shifts the name right.</summary>
        Public Shared Function PrintIn3ColumnLeftAcrossPage(g As Graphics, font As Font, leftText As String, centerText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single, brush As Brush, offset As Integer, noOfLine As Decimal) As Single
            Dim w As Single = rightX - leftX
            DrawRight(g, font, centerText, leftX + w * 0.75F, y, brush)
            DrawRight(g, font, rightText, rightX, y, brush)
            Return DrawLines(g, font, Wrap(g, font, leftText, w * 0.55F - offset), leftX + offset, y, brush, noOfLine)
        End Function

        ''' <summary>One line: amount, name from 15 %, price right-aligned.</summary>
        Public Shared Sub PrintIn3ColumnAmountFirst(g As Graphics, font As Font, leftText As String, centerText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single)
            Draw(g, font, leftText, leftX, y)
            Draw(g, font, centerText, leftX + Math.Max((rightX - leftX) * 0.15F, TextWidth(g, font, leftText & " ")), y)
            DrawRight(g, font, rightText, rightX, y)
        End Sub

        ''' <summary>cutOffRight: left wraps beside the right text (on the first line); otherwise left wraps
        ''' across the page and the right text goes on its last line, or below it when it does not fit there.</summary>
        Public Shared Function PrintLeftRightAcrossPage(g As Graphics, font As Font, leftText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single, brush As Brush, offset As Integer, noOfLine As Decimal, Optional cutOffRight As Boolean = False) As Single
            Dim w As Single = rightX - leftX - offset
            Dim rightWidth As Single = TextWidth(g, font, rightText & " ")
            Dim lines As String() = Wrap(g, font, leftText, If(cutOffRight, w - rightWidth, w))
            Dim row As Integer = If(cutOffRight, 0, lines.Length - 1)
            If Not cutOffRight AndAlso TextWidth(g, font, lines(row)) + rightWidth > w Then row += 1
            DrawRight(g, font, rightText, rightX, y + row * LineAdvance(g, font, noOfLine), brush)
            DrawLines(g, font, lines, leftX + offset, y, brush, noOfLine)
            Return y + Math.Max(lines.Length, row + 1) * LineAdvance(g, font, noOfLine)
        End Function

        ''' <summary>Amount, full name wrapped in the name column, unit price and price on the first line.</summary>
        Public Shared Function PrintIn4ColumnAmountFirstFullName(g As Graphics, font As Font, nameText As String, leftText As String, centerText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single, brush As Brush, offset As Integer, noOfLine As Decimal) As Single
            Dim w As Single = rightX - leftX
            Draw(g, font, leftText, leftX + offset, y, brush)
            DrawRight(g, font, centerText, leftX + w * 0.75F, y, brush)
            DrawRight(g, font, rightText, rightX, y, brush)
            Return DrawLines(g, font, Wrap(g, font, nameText, w * 0.4F), leftX + w * 0.15F, y, brush, noOfLine)
        End Function

        ''' <summary>One line: amount, name (not wrapped), unit price, price.</summary>
        Public Shared Sub PrintIn4Column(g As Graphics, font As Font, nameText As String, leftText As String, centerText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single)
            Dim w As Single = rightX - leftX
            Draw(g, font, leftText, leftX, y)
            Draw(g, font, nameText, leftX + w * 0.15F, y)
            DrawRight(g, font, centerText, leftX + w * 0.75F, y)
            DrawRight(g, font, rightText, rightX, y)
        End Sub

        Public Shared Sub PrintLeftRight(g As Graphics, font As Font, leftText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single)
            Draw(g, font, leftText, leftX, y)
            DrawRight(g, font, rightText, rightX, y)
        End Sub

        ''' <summary>One line: left text ending at the middle of the row, right text starting there.</summary>
        Public Shared Function PrintLeftRightMiddle(g As Graphics, font As Font, leftText As String, rightText As String, leftX As Integer, rightX As Integer, y As Single, brush As Brush, offset As Integer, noOfLine As Decimal) As Single
            Dim middle As Single = (leftX + rightX) / 2.0F
            DrawRight(g, font, leftText & " ", middle, y, brush)
            Draw(g, font, rightText, middle + offset, y, brush)
            Return y + LineAdvance(g, font, noOfLine)
        End Function

        Private Shared Function RuleLine(g As Graphics, font As Font, ch As Char, leftX As Integer, rightX As Integer, y As Single) As Single
            Draw(g, font, New String(ch, CInt(Math.Floor((rightX - leftX) / TextWidth(g, font, ch)))), leftX, y)
            Return y + font.GetHeight(g)
        End Function

        Public Shared Function PrintDoubleDotLineAcrossPage(g As Graphics, font As Font, leftX As Integer, rightX As Integer, y As Single) As Single
            Return RuleLine(g, font, "="c, leftX, rightX, y)
        End Function

        Public Shared Function PrintDotLineAcrossPage(g As Graphics, font As Font, leftX As Integer, rightX As Integer, y As Single) As Single
            Return RuleLine(g, font, "-"c, leftX, rightX, y)
        End Function

        Public Shared Function PrintAcrossPage(g As Graphics, font As Font, text As String, leftX As Integer, rightX As Integer, y As Single, brush As Brush, offset As Integer, noOfLine As Decimal) As Single
            Return DrawLines(g, font, Wrap(g, font, text, rightX - leftX - offset), leftX + offset, y, brush, noOfLine)
        End Function

        ''' <summary>Draws img at (x, y) at its own size (pixels / dpi), shrunk to fit up to rightX; bottomY is not used.</summary>
        Public Shared Function PrintImage(g As Graphics, x As Single, rightX As Integer, y As Single, bottomY As Single, img As Image) As Single
            Dim width As Single = ConvertImageWidthFromPixelToMillimeter(img)
            Dim height As Single = img.Height * 25.4F / Dpi(img.VerticalResolution)
            Dim scale As Single = Math.Min(1.0F, (rightX - x) / width)
            g.DrawImage(img, x, y, width * scale, height * scale)
            Return y + height * scale
        End Function

        Public Shared Function TextArrayForMultilpleLine(g As Graphics, font As Font, text As String, leftX As Integer, rightX As Integer) As String()
            Return Wrap(g, font, text, rightX - leftX)
        End Function

        Public Shared Function IsTextWithinLen(g As Graphics, font As Font, text As String, maxWidth As Integer) As Boolean
            Return TextWidth(g, font, text) <= maxWidth
        End Function

        Public Shared Function ConvertImageWidthFromPixelToMillimeter(img As Image) As Single
            Return img.Width * 25.4F / Dpi(img.HorizontalResolution)
        End Function

        ''' <summary>Under Mono a new Bitmap (e.g. from ZXing) reports 0 dpi: 96 is used then.</summary>
        Private Shared Function Dpi(resolution As Single) As Single
            Return If(resolution > 0, resolution, 96.0F)
        End Function

        ''' <summary>CODE_128 barcode, one pixel per module at 96 dpi (0.26 mm), digits printed below.</summary>
        Public Shared Function GetImageBarCodeFromText(text As String) As Image
            Return BarCode(text, 96, 50)
        End Function

        ''' <summary>Narrower CODE_128 barcode: one pixel per module at 203 dpi (0.125 mm).</summary>
        Public Shared Function GetImageTiffBarCodeFromText(text As String) As Image
            Return BarCode(text, 203, 100)
        End Function

        Private Shared Function BarCode(text As String, dpi As Single, height As Integer) As Bitmap
            Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.CODE_128,
                .Options = New Common.EncodingOptions With {.Width = 0, .Height = height, .Margin = 10}}
            Dim bmp As Bitmap = writer.Write(text)
            bmp.SetResolution(dpi, dpi)
            Return bmp
        End Function

    End Class

End Namespace
