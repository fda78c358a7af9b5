Imports kotor_tool

Public Class TGAWriterTests

    <Fact>
    Public Sub WritesA64x64TgaWithBgrPixels()
        ' Pixel bytes start after a 128-byte lead-in, so the buffer holds 128 + 12288 = 12416
        ' bytes.
        Dim data(128 + 64 * 64 * 3 - 1) As Byte
        For i As Integer = 0 To 64 * 64 - 1
            data(128 + i * 3) = CByte(i Mod 256)
            data(128 + i * 3 + 1) = 7
            ' First and third bytes differ per pixel, so a swap shows; pixel 300 holds 44, 7, 211.
            data(128 + i * 3 + 2) = CByte(255 - i Mod 256)
        Next
        Dim writer As New TGAWriter(data)
        writer.rgb2bgr()
        writer.writefile()

        Dim tga As Byte() = File.ReadAllBytes("E:\!output\test.tga")
        File.Delete("E:\!output\test.tga")
        ' Header: image type 2, width and height 64 as little-endian shorts, 24 bits per pixel.
        Assert.Equal(New Byte() {0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0, 64, 0, 64, 0, 24, 0}, tga.Take(18).ToArray())
        For i As Integer = 0 To 64 * 64 - 1
            ' After the 18-byte header, each pixel must have its first and third bytes swapped.
            Assert.Equal(New Byte() {CByte(255 - i Mod 256), 7, CByte(i Mod 256)}, tga.Skip(18 + i * 3).Take(3).ToArray())
        Next
        Assert.ThrowsAny(Of Exception)(Function() New TGAWriter(New Byte(99) {}))
    End Sub
End Class
