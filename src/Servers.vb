''' <summary>
''' The device's servers: the upload server program UploadServer.exe.
''' </summary>
Public Module Servers
    Private Const UPLOAD_SERVER_EXE As String = "UploadServer.exe"

    Public Function IsUploadServerRunning() As Boolean
        ' The check takes the process name without ".exe", while stopping and starting take the
        ' file name.
        Return Processes.IsProcessRunning("UploadServer")
    End Function

    Public Sub StopUploadServer()
        Processes.KillProcess(UPLOAD_SERVER_EXE)
    End Sub

    Public Sub StartUploadServer()
        Dim errorMsg As String = ""
        Processes.StartProcessDetached(UPLOAD_SERVER_EXE, "", errorMsg)
    End Sub
End Module
