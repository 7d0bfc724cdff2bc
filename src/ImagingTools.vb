' Loads an image file by delegating to ImagingToolsCF.
Imports System.Drawing


Public Class ImagingTools

    Public Shared Function GetImageFromFile(ByVal imageFilePath As String) As Image
        Return ImagingToolsCF.GetImageFromFile(imageFilePath)
    End Function

End Class
