' Stand-in for the device's programs BSPUpdate.exe, EraseDataPart.exe, Softreset.exe,
' explorer.exe and UploadServer.exe: copied under each name, it prints that name and its
' arguments. As UploadServer it keeps running until it is killed.
Module DeviceProgram
    Sub Main(ByVal args() As String)
        Dim name As String = IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location)
        Console.WriteLine(name & " " & String.Join(" ", args))
        If name = "UploadServer" Then
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End If
    End Sub
End Module
