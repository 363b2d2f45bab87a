' Stand-in for the vendor assembly FrontCenterObjectLib: shared front-end objects; here only the QR code generator.
Imports ZXing

Namespace FrontCenterObjectLib

    Public Class FrontObjLib

        ''' <summary>QR code of text, scale pixels per module (1 when scale is 0) plus a one-module quiet zone;
        ''' version is not used (the smallest version that holds the text is chosen).</summary>
        Public Shared Function GenerateQrCode(text As String, scale As Integer, version As Integer) As Bitmap
            Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.QR_CODE,
                .Options = New QrCode.QrCodeEncodingOptions With {.Margin = 1, .CharacterSet = "UTF-8"}}
            Dim size As Integer = writer.Encode(text).Width * scale
            writer.Options.Width = size
            writer.Options.Height = size
            Return writer.Write(text)
        End Function

    End Class

End Namespace
