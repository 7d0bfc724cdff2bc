Imports OpenNETCF.Drawing
Imports System.Drawing
Imports System.Drawing.Imaging
Imports OpenNETCF
Imports OpenNETCF.Drawing.Imaging

Public Class ImagingToolsCF

    ''' <summary>
    ''' Decodes the file with the imaging factory and returns a Bitmap. The source width and height
    ''' are kept, so there is no scaling, only conversion to 16-bit RGB565.
    ''' </summary>
    Public Shared Function GetImageFromFile(ByVal imageFilePath As String) As Image
        ' Read Image Information
        Dim ImageHeight As UInt32 'height of image
        Dim ImageWidth As UInt32 'width of image


        'Get Factory instantiated
        Dim ImageFactory As OpenNETCF.Drawing.Imaging.ImagingFactory = New ImagingFactory()

        Dim MyImage As OpenNETCF.Drawing.Imaging.IImage = Nothing
        Dim MyBitmap As OpenNETCF.Drawing.Imaging.IBitmapImage = Nothing

        'create the image
        ImageFactory.CreateImageFromFile(imageFilePath, MyImage)

        'now let's see what this baby holds
        Dim myInfo As OpenNETCF.Drawing.Imaging.ImageInfo = New OpenNETCF.Drawing.Imaging.ImageInfo()
        MyImage.GetImageInfo(myInfo)

        'Grab the relevant data from the image object
        ImageWidth = myInfo.Width
        ImageHeight = myInfo.Height

        'create the bitmap
        ImageFactory.CreateBitmapFromImage(MyImage, ImageWidth, ImageHeight, System.Drawing.Imaging.PixelFormat.Format16bppRgb565, OpenNETCF.Drawing.Imaging.InterpolationHint.Default, MyBitmap)

        'convert the IBIT to a Bitmap and set the buffer as its source
        Return ImageUtils.IBitmapImageToBitmap(MyBitmap)
    End Function

End Class
