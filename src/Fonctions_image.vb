' Converts between images and byte arrays, using JPEG as the storage format when turning an image
' into bytes.
Imports System.Drawing.Imaging
Imports System.IO

Module Fonctions_Image

#Region "F_ByteArrayToImage"
    Function F_ByteArrayToImage(ByVal ByteArray As Byte()) As System.Drawing.Image
        '*************************************************************************
        'But   : CONVERTIR UN ByteArray VERS UN IMAGE
        '*************************************************************************
        Dim ImageInMemory = New MemoryStream(ByteArray, 0, ByteArray.Length)
        ' The stream is left open because an Image created from a stream needs that stream for its
        ' whole lifetime.
        Return System.Drawing.Image.FromStream(ImageInMemory, True)
    End Function
#End Region

#Region "F_ImageToByteArray"
    Function F_ImageToByteArray(ByVal img As System.Drawing.Image) As Byte()
        '*************************************************************************
        'But   : CONVERTIR UN IMAGE VERS UN ByteArray
        '*************************************************************************
        Dim memStream As System.IO.MemoryStream = New MemoryStream()
        ' Always saved as JPEG whatever the source format, so the bytes are lossy and any
        ' transparency is lost.
        img.Save(memStream, ImageFormat.Jpeg)
        Return memStream.ToArray()
    End Function
#End Region

End Module
