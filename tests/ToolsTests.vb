Imports System.Drawing.Imaging

Public Class ToolsTests

    <Fact>
    Public Sub GetNetworkInfoString_GivesThreeLinesAnAdapterInTheComparersOrder()
        Dim infoText As New System.Text.StringBuilder()
        NetworkTools.GetNetworkInfoString(infoText)
        Dim lines As String() = infoText.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' The output must have exactly three lines for every adapter that System.Net reports, so
        ' no adapter is skipped.
        Assert.Equal(3 * System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Length, lines.Length)
        Dim lastNumber As Integer = -1
        For i As Integer = 0 To lines.Length - 1 Step 3
            ' Adapters are numbered LAN1, LAN2 and so on, in output order.
            Assert.StartsWith("LAN" & (i \ 3 + 1) & ": ", lines(i))
            Assert.StartsWith("IpAddress: ", lines(i + 1))
            Assert.StartsWith("Subnet: ", lines(i + 2))
            ' The last character before " (" is read as the adapter's number; a non-digit counts
            ' as -1. Numbers must not decrease, so an adapter whose name ends in 2 may follow one
            ' ending in 1 but not the reverse.
            Dim nameEnd As Char = lines(i).Substring(0, lines(i).LastIndexOf(" (")).Last()
            Dim number As Integer = If(Char.IsDigit(nameEnd), CInt(Char.GetNumericValue(nameEnd)), -1)
            Assert.True(number >= lastNumber, lines(i))
            lastNumber = number
        Next
    End Sub

    <Fact>
    Public Sub GetImageFromFile_KeepsTheSizeIn16BitRgb565()
        Dim file As String = Path.GetTempFileName() & ".png"
        ' Only two pixels are set, and the rest keep the new bitmap's default color.
        Using source As New Bitmap(3, 2)
            source.SetPixel(0, 0, Color.Red)
            source.SetPixel(2, 1, Color.Blue)
            source.Save(file, ImageFormat.Png)
        End Using
        Dim image As Bitmap = DirectCast(ImagingTools.GetImageFromFile(file), Bitmap)
        Assert.Equal(New Size(3, 2), image.Size)
        Assert.Equal(PixelFormat.Format16bppRgb565, image.PixelFormat)
        Dim red As Color = image.GetPixel(0, 0)
        Dim blue As Color = image.GetPixel(2, 1)
        ' RGB565 keeps five bits of red and of blue. So 255 becomes 255 >> 3 = 31, which expands
        ' back to at least 31 << 3 = 248.
        Assert.True(red.R >= 248 AndAlso red.G = 0 AndAlso red.B = 0, red.ToString())
        Assert.True(blue.R = 0 AndAlso blue.G = 0 AndAlso blue.B >= 248, blue.ToString())
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ParseHelper_TryParse_GivesZeroWhereItFails()
        ' The result starts at -1, so the test shows that a failed parse writes 0.
        Dim result As Integer = -1
        Assert.True(ParseHelper.TryParse("42", result))
        Assert.Equal(42, result)
        Assert.False(ParseHelper.TryParse("x", result))
        Assert.Equal(0, result)
        ' 99999999999 is beyond the Integer range, so the overflow counts as a failed parse.
        Assert.False(ParseHelper.TryParse("99999999999", result))
        Assert.Equal(0, result)
    End Sub

    <Fact>
    Public Sub Processes_StartFindAndKill()
        Dim errorMsg As String = ""
        Dim processId As Integer = 0
        ' The new process's id comes back through the ByRef argument.
        Assert.True(Processes.StartProcessDetached("UploadServer.exe", "", errorMsg, processId))
        Assert.NotEqual(0, processId)
        Threading.Thread.Sleep(300)
        ' The lookup matches the name without ".exe", ignoring case.
        Assert.True(Processes.IsProcessRunning("uploadserver"))
        Processes.KillProcess("UploadServer.exe")
        Threading.Thread.Sleep(300)
        Assert.False(Processes.IsProcessRunning("UploadServer"))

        ' StartProcessAndWaitForExit returns only after the program ends, and leaves errorMsg
        ' empty on success.
        Assert.True(Processes.StartProcessAndWaitForExit("EraseDataPart.exe", "", errorMsg))
        Assert.Equal("", errorMsg)
        Assert.False(Processes.StartProcessAndWaitForExit("NoSuchProgram.exe", "", errorMsg))
        Assert.StartsWith("failed to start process 'NoSuchProgram.exe': ", errorMsg)

        Assert.True(Processes.StartSingleExplorerProcess())
    End Sub

End Class
