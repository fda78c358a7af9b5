' Strips a 128-byte prefix from the input, swaps the red and blue bytes of each pixel, and writes
' the pixels after a fixed uncompressed true-color TGA header.
Imports System.IO

Namespace kotor_tool
Public Class TGAWriter

    Public _data(10) As Byte

    Sub New(ByVal data As Byte())
        ' An upper bound of Length-129 gives Length-128 elements, so input shorter than 128 bytes
        ' fails; for example, 12416 bytes leave 12288, one 64x64 image at 24 bits.
        ReDim _data(data.Length - 129)
        Array.Copy(data, 128, _data, 0, data.Length - 128)
    End Sub

    Public Sub rgb2bgr()
        Dim i As Integer
        For i = 0 To (_data.Length / 3) - 1
            Dim temp As Byte = _data(i * 3)
            ' Swapping bytes 0 and 2 of each three-byte group turns RGB order into the BGR order
            ' that TGA stores.
            _data(i * 3) = _data((i * 3) + 2)
            _data(i * 3 + 2) = temp
        Next
    End Sub

    Public Sub writefile()
        Dim file = New FileStream("E:\!output\test.tga", FileMode.Create)
        Dim writer = New BinaryWriter(file, System.Text.Encoding.ASCII)

        ' The fields add up to an 18-byte header with image type 2, width 64, height 64 and depth
        ' 24.
        writer.Write(CByte(&H0)) : writer.Write(CByte(&H0)) : writer.Write(CByte(2)) _
        : writer.Write(0) : writer.Write(0) : writer.Write(CByte(0)) : writer.Write(CShort(64)) _
        : writer.Write(CShort(64)) : writer.Write(CShort(24)) : writer.Write(_data)
        writer.Close()
    End Sub
End Class
End Namespace
