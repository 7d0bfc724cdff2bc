' Stand-in for OpenNETCF.Drawing.Imaging and OpenNETCF.Drawing.ImageUtils: the file is decoded
' with System.Drawing and its pixels are held at the asked size in 16-bit RGB565.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Drawing.Imaging

    Public Enum InterpolationHint
        [Default] = 0
    End Enum

    ''' <summary>
    ''' Only the width and height are held here. The OpenNETCF structure also carries the image's
    ''' pixel format, resolution and flags.
    ''' </summary>
    Public Structure ImageInfo
        Public Width As UInt32
        Public Height As UInt32
    End Structure

    Public Interface IImage
        Sub GetImageInfo(ByRef info As ImageInfo)
    End Interface

    Public Interface IBitmapImage
    End Interface

    Friend Class DecodedImage
        Implements IImage

        Friend ReadOnly Picture As Bitmap

        Friend Sub New(ByVal picture As Bitmap)
            Me.Picture = picture
        End Sub

        Public Sub GetImageInfo(ByRef info As ImageInfo) Implements IImage.GetImageInfo
            info.Width = CUInt(Picture.Width)
            info.Height = CUInt(Picture.Height)
        End Sub
    End Class

    ''' <summary>Pixels in RGB565, one row after another, Stride bytes a row.</summary>
    Friend Class Rgb565Image
        Implements IBitmapImage

        Friend ReadOnly Width As Integer
        Friend ReadOnly Height As Integer
        Friend ReadOnly Stride As Integer
        Friend ReadOnly Pixels As Byte()

        Friend Sub New(ByVal source As Bitmap)
            Width = source.Width
            Height = source.Height
            Stride = (Width * 2 + 3) And Not 3
            Pixels = New Byte(Stride * Height - 1) {}
            For y As Integer = 0 To Height - 1
                For x As Integer = 0 To Width - 1
                    Dim c As Color = source.GetPixel(x, y)
                    Dim value As Integer = ((CInt(c.R) >> 3) << 11) Or ((CInt(c.G) >> 2) << 5) Or (CInt(c.B) >> 3)
                    Pixels(y * Stride + x * 2) = CByte(value And &HFF)
                    Pixels(y * Stride + x * 2 + 1) = CByte(value >> 8)
                Next
            Next
        End Sub
    End Class

    Public Class ImagingFactory

        Public Sub CreateImageFromFile(ByVal fileName As String, ByRef image As IImage)
            Using fileImage As Image = System.Drawing.Image.FromFile(fileName)
                image = New DecodedImage(New Bitmap(fileImage))
            End Using
        End Sub

        ''' <summary>
        ''' The hints argument is ignored, and scaling always uses nearest neighbour. Any format but
        ''' Format16bppRgb565 throws. OpenNETCF passes both arguments on to the Windows CE imaging
        ''' factory, which also accepts other pixel formats.
        ''' </summary>
        Public Sub CreateBitmapFromImage(ByVal image As IImage, ByVal width As UInt32, ByVal height As UInt32, ByVal format As PixelFormat, ByVal hints As InterpolationHint, ByRef bitmap As IBitmapImage)
            If format <> PixelFormat.Format16bppRgb565 Then
                Throw New NotSupportedException("only Format16bppRgb565 is supported: " & format.ToString())
            End If
            Using scaled As New Bitmap(CInt(width), CInt(height), PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(scaled)
                    g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    g.DrawImage(DirectCast(image, DecodedImage).Picture, 0, 0, CInt(width), CInt(height))
                End Using
                bitmap = New Rgb565Image(scaled)
            End Using
        End Sub
    End Class

End Namespace

Namespace Drawing

    Public Class ImageUtils

        ''' <summary>
        ''' libgdiplus can neither draw into nor lock a 16bpp bitmap, so the Bitmap is laid over a
        ''' copy of the pixels in unmanaged memory, which it needs for as long as it lives.
        ''' </summary>
        Public Shared Function IBitmapImageToBitmap(ByVal bitmap As Imaging.IBitmapImage) As Bitmap
            Dim source As Imaging.Rgb565Image = DirectCast(bitmap, Imaging.Rgb565Image)
            Dim scan0 As IntPtr = Marshal.AllocHGlobal(source.Pixels.Length)
            Marshal.Copy(source.Pixels, 0, scan0, source.Pixels.Length)
            Return New Bitmap(source.Width, source.Height, source.Stride, PixelFormat.Format16bppRgb565, scan0)
        End Function
    End Class

End Namespace
