''' <summary>
''' The start: the login first; then, given the path of an image file, its update, else the
''' network information.
''' </summary>
Module Program

    ''' <summary>
    ''' The login gates both actions, and only the first argument is used as the image path.
    ''' OnScreenKeyboard.CleanUp runs on every path, including a refused login.
    ''' </summary>
    Sub Main(ByVal args() As String)
        If PasswordInputDialog.CheckLogin() Then
            If args.Length = 0 Then
                Dim infoText As New System.Text.StringBuilder()
                ' GetNetworkInfoString appends to the given builder, three lines for each adapter:
                ' name, IpAddress and Subnet.
                NetworkTools.GetNetworkInfoString(infoText)
                MessageBox.Show(infoText.ToString(), "Network", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            Else
                UpdateFromImageFile(args(0))
            End If
        End If
        OnScreenKeyboard.CleanUp()
    End Sub

    Private Sub UpdateFromImageFile(ByVal imageFilePath As String)
        ' The installer is always the WEC one, built with an empty DeviceInfoTpinfo.
        Dim update As ImageUpdate = New ImageUpdateWECSmart(New Device.DeviceInfoTpinfo())
        Dim info As New ImageUpdate.ImageInfo()
        ' ReadImageInfo fills info through ByRef. When it returns False, nothing is asked and
        ' nothing is installed.
        If Not update.ReadImageInfo(imageFilePath, info) Then
            MessageBox.Show("Invalid image file: " & imageFilePath, "Image update", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
            Return
        End If

        ' The SW range comes from the two digits of the image's HwSw setting. For example, "19"
        ' shows as 1 to 9.
        Dim question As String = "Article: " & info.articleNr & Environment.NewLine & "Date: " & info.imageDate & Environment.NewLine & "Version: " & info.imageVersion & Environment.NewLine & "Device line: " & info.deviceLine & Environment.NewLine & "SW: " & info.swNrMin & " to " & info.swNrMax & Environment.NewLine & Environment.NewLine & "Install this image?"
        If MessageBox.Show(question, "Image update", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> DialogResult.OK Then
            Return
        End If

        Dim progressForm As New Form()
        progressForm.Text = "Updating image"
        progressForm.ClientSize = New Size(300, 40)
        Dim progressBar As New ProgressBar()
        progressBar.Dock = DockStyle.Fill
        progressForm.Controls.Add(progressBar)
        ' The form is shown without a modal loop. The update runs on this thread, so Progress
        ' refreshes the bar itself for each value.
        progressForm.Show()

        Dim progress As New ImageUpdate.Progress(progressBar)
        Dim errorMsg As String = ""
        Dim isSuccess As Boolean = update.UpdateImage(imageFilePath, progress, errorMsg)
        ' The progress form is closed before any result box appears.
        progressForm.Dispose()

        If isSuccess Then
            MessageBox.Show(update.GetUpdateFinishedMessage(), "Image update", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            ' OnUpdateFinished runs only after a successful update, and only when IsAutoRestart
            ' says so.
            If update.IsAutoRestart() Then
                update.OnUpdateFinished()
            End If
        Else
            MessageBox.Show(errorMsg, "Image update", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
        End If
    End Sub

End Module
