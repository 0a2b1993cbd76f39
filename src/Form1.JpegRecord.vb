Imports System.Drawing.Imaging
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' PropertyItem has no public constructor. Borrowing one from a freshly saved JPEG fails
    ' under Mono's GDI+ (libgdiplus), which gives such a JPEG no property items.
    Private Shared Function NewPropertyItem() As PropertyItem
        Return CType(Activator.CreateInstance(GetType(PropertyItem), True), PropertyItem)
    End Function

    ' Saves the image as a JPEG carrying the item (the ImageDescription record) in an EXIF APP1
    ' segment right after the start marker, since libgdiplus writes no property items itself.
    Private Shared Sub SaveJpeg(ByVal image As Image, ByVal fileName As String, ByVal encoder As ImageCodecInfo, ByVal parameters As EncoderParameters, ByVal item As PropertyItem)
        Dim jpeg As New MemoryStream
        image.Save(jpeg, encoder, parameters)
        ' A little-endian TIFF header and one IFD entry whose value follows the IFD at offset 26.
        Dim exif As New BinaryWriter(New MemoryStream)
        exif.Write(System.Text.Encoding.ASCII.GetBytes("Exif" & vbNullChar & vbNullChar & "II*" & vbNullChar))
        exif.Write(8)
        exif.Write(CShort(1))
        exif.Write(CShort(item.Id))
        exif.Write(item.Type)
        exif.Write(item.Len)
        exif.Write(26)
        exif.Write(0)
        exif.Write(item.Value, 0, item.Len)
        Dim app1() As Byte = CType(exif.BaseStream, MemoryStream).ToArray()
        Using file As New FileStream(fileName, FileMode.Create)
            file.Write(jpeg.GetBuffer(), 0, 2)
            file.Write(New Byte() {&HFF, &HE1, CByte((app1.Length + 2) >> 8), CByte((app1.Length + 2) And &HFF)}, 0, 4)
            file.Write(app1, 0, app1.Length)
            file.Write(jpeg.GetBuffer(), 2, CInt(jpeg.Length) - 2)
        End Using
    End Sub
End Class
