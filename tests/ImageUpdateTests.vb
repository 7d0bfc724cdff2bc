Imports BelreDex.Device
Imports Ionic.Zip

''' <summary>
''' The UpdateImage tests need the device's \Packages folder, UploadServer.exe and
''' StorageMgrWrapper.dll.
''' </summary>
Public Class ImageUpdateTests
    Private ReadOnly update As New ImageUpdateWECSmart(New DeviceInfoTpinfo())

    ''' <summary>
    ''' The test checks that the Packages partition can be mounted again after a failed update, and
    ''' takes a result of 0 as a successful mount.
    ''' </summary>
    Private Declare Auto Function fnMountPackagePartition Lib "StorageMgrWrapper.dll" () As Integer
    Private Declare Auto Function fnUnMountPackagePartition Lib "StorageMgrWrapper.dll" () As Integer

    ''' <summary>A .wec archive of image.xml with the given settings and the given entries.</summary>
    Private Shared Function MakeImage(ByVal settings As String, ParamArray entryNames As String()) As String
        ' The archive gets a new path beside the empty file that GetTempFileName creates.
        Dim imageFile As String = Path.GetTempFileName() & ".wec"
        Using zip As New ZipFile()
            ' Passing Nothing leaves image.xml out, giving an archive the reader must reject.
            If settings IsNot Nothing Then
                zip.AddEntry("image.xml", "<?xml version=""1.0""?>" & vbLf & "<wec>" & settings & "</wec>")
            End If
            For Each name As String In entryNames
                zip.AddEntry(name, "data of " & name)
            Next
            zip.Save(imageFile)
        End Using
        Return imageFile
    End Function

    <Fact>
    Public Sub ReadImageInfo_ReadsTheSettingsOfImageXml()
        Dim info As New ImageUpdate.ImageInfo()
        Assert.Equal("wec", update.GetImageFileExtensions())
        ' The image value splits at "#" into article, date and version, and type goes to
        ' deviceLine. HwSw "19" is read digit by digit, so min is 1 and max is 9.
        Assert.True(update.ReadImageInfo(MakeImage("<image value=""A1#D1#V1""/><HwSw value=""19""/><type value=""WEC7""/>"), info))
        Assert.Equal({"A1", "D1", "V1", "WEC7"}, {info.articleNr, info.imageDate, info.imageVersion, info.deviceLine})
        Assert.Equal({1, 9}, {info.swNrMin, info.swNrMax})

        ' A one-digit HwSw or an image value with only two parts makes ReadImageInfo fail.
        Assert.False(update.ReadImageInfo(MakeImage("<image value=""A1#D1#V1""/><HwSw value=""1""/>"), info))
        Assert.False(update.ReadImageInfo(MakeImage("<image value=""A1#D1""/><HwSw value=""19""/>"), info))
        Assert.False(update.ReadImageInfo(MakeImage(Nothing, "other.xml"), info))
    End Sub

    <Fact>
    Public Sub UpdateImage_InstallsTheImageAndLeavesTheUploadServerStopped()
        ' The install path is relative to \Packages. The file is deleted first, so reading it
        ' later proves the update wrote it.
        Directory.CreateDirectory("\Packages\pkg")
        File.Delete("\Packages\pkg\a.cab")
        ' The server is started so the test can see UpdateImage stop it. The pauses give the
        ' process time to start or end.
        Servers.StartUploadServer()
        Threading.Thread.Sleep(300)
        Dim bar As New ProgressBar()
        Dim errorMsg As String = Nothing
        Dim imageFile As String = MakeImage("<update value=""bsp""/><install value=""pkg\a.cab""/>", "bsp/nk.bin", "pkg/a.cab")

        Assert.True(update.UpdateImage(imageFile, New ImageUpdate.Progress(bar), errorMsg))
        Assert.Equal("", errorMsg)
        Assert.Equal("data of pkg/a.cab", File.ReadAllText("\Packages\pkg\a.cab"))
        Assert.Equal(220, bar.Value)
        Threading.Thread.Sleep(300)
        Assert.False(Servers.IsUploadServerRunning())
    End Sub

    <Fact>
    Public Sub UpdateImage_FailsOnABadEntryOrAMissingInstallFile()
        Servers.StartUploadServer()
        Threading.Thread.Sleep(300)
        Dim errorMsg As String = Nothing
        ' The "../" entry would land outside the extraction folder. It fails the preparation step,
        ' after which the server must be running again.
        Dim imageFile As String = MakeImage("<install value=""a.cab""/>", "a.cab", "../escaped.cab")

        Assert.False(update.UpdateImage(imageFile, New ImageUpdate.Progress(New ProgressBar()), errorMsg))
        Assert.Equal("while preparing image: invalid entry in image archive: ../escaped.cab", errorMsg)
        Threading.Thread.Sleep(300)
        Assert.True(Servers.IsUploadServerRunning())
        Servers.StopUploadServer()

        ' The failed copy leaves the Packages partition unmounted, so it mounts again.
        Assert.False(update.UpdateImage(MakeImage("<install value=""missing.cab""/>"), New ImageUpdate.Progress(New ProgressBar()), errorMsg))
        Assert.StartsWith("while updating packages partition: ", errorMsg)
        Assert.Equal(0, fnMountPackagePartition())
        fnUnMountPackagePartition()
    End Sub

End Class
