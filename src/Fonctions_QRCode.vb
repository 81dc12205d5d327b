' Renders a string as a QR code bitmap with ZXing, 300 by 300 pixels unless other sizes are
' passed, with the quiet-zone margin set to zero.
Imports System.Drawing
Imports ZXing
Imports ZXing.Common

Module Fonctions_QRCode
    Function F_QRCode_Generation(QR_data As String, Optional QR_Height As Integer = 300, Optional QR_Width As Integer = 300) As Image
        Dim QRcode As BarcodeWriter = New BarcodeWriter()

        QRcode.Format = ZXing.BarcodeFormat.QR_CODE
        Dim Qr_Options = New EncodingOptions With {
            .Height = QR_Height,
            .Width = QR_Width,
            .Margin = 0
        }

        QRcode.Options = Qr_Options
        Return QRcode.Write(QR_data)
    End Function
End Module
