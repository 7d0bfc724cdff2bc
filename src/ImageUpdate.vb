''' <summary>
''' Base of the image installers: reads an image file's information, installs it and tells how the
''' update finishes.
''' </summary>
Public MustInherit Class ImageUpdate

    Public Enum ImageUpdateType
        WEC
    End Enum

    Public Structure ImageInfo
        Public deviceLine As String
        Public articleNr As String
        Public imageDate As String
        Public imageVersion As String
        Public hasSwNr As Boolean
        Public swNrMin As Integer
        Public swNrMax As Integer
        Public imageType As ImageUpdateType
    End Structure

    ''' <summary>
    ''' Shows the update's progress on a ProgressBar. The update runs on the UI thread, so each
    ''' value is drawn at once.
    ''' </summary>
    Public Class Progress
        Private ReadOnly progressBar As ProgressBar

        Public Sub New(ByVal progressBar_p As ProgressBar)
            progressBar = progressBar_p
        End Sub

        Public Sub EnableProgressBar(ByVal min As Integer, ByVal max As Integer)
            progressBar.Minimum = min
            progressBar.Maximum = max
            progressBar.Value = min
            progressBar.Visible = True
            progressBar.Refresh()
        End Sub

        Public Sub SetValue(ByVal value As Integer)
            progressBar.Value = value
            progressBar.Refresh()
        End Sub
    End Class

    Protected deviceInfoTpInfo As Device.DeviceInfoTpinfo

    Public Sub New(ByVal deviceInfoTpInfo_p As Device.DeviceInfoTpinfo)
        deviceInfoTpInfo = deviceInfoTpInfo_p
    End Sub

    Public MustOverride Function GetImageFileExtensions() As String
    Public MustOverride Function ReadImageInfo(ByVal imageFilePath As String, ByRef imageInfo As ImageInfo) As Boolean
    Public MustOverride Function UpdateImage(ByVal imageFilePath As String, ByRef progress As Progress, ByRef errorMsg As String) As Boolean
    Public MustOverride Function GetUpdateFinishedMessage() As String
    Public MustOverride Function IsAutoRestart() As Boolean
    Public MustOverride Sub OnUpdateFinished(Optional ByRef wasCanceled As Boolean = False)

    ''' <summary>
    ''' The value of a digit of the HwSw setting; a character that is no digit gives 0.
    ''' </summary>
    Protected Function ConvertHwSwNr(ByVal c As Char) As Integer
        Dim nr As Integer = 0
        ParseHelper.TryParse(c, nr)
        Return nr
    End Function

End Class
