' Handles .wec device images, which are zip archives carrying an image.xml descriptor.
' ReadImageInfo extracts only image.xml into \flashdisk, parses its image, HwSw and type
' attributes into an ImageInfo, and then deletes the file. UpdateImage unpacks the whole archive
' into a new temp folder and passes the update directory named in image.xml to BSPUpdate.exe. It
' then copies each install file onto the mounted packages partition, runs EraseDataPart.exe and
' removes the temp folder. The temp path lives in an instance field and extraction progress lives
' in shared fields, so ExtractZipFile and its event handler rely on UpdateWECImage setting them
' first; after an uncanceled update, OnUpdateFinished soft-resets the device.
Imports BelreDex.Device
Imports System.IO
Imports System.Xml
Imports Ionic.Zip

Public Class ImageUpdateWECSmart
    Inherits ImageUpdate

    Private Const UNPACK_DIR As String = "\flashdisk" 'Zweck: System soll erkennen, dass eine Updatepartition gemountet wird. Der Ordner entspricht den Namen der Updatepartition
    Private Const IMAGE_XML_FILENAME As String = "image.xml"

    Private Const BSP_UPDATE_EXE As String = "BSPUpdate.exe"
    Private Const exeFilePathSoftReset As String = "\Windows\Softreset.exe"
    Private Const ERASE_FLASH_AFTER_BOOT_EXE As String = "EraseDataPart.exe"


    Public Sub New(ByVal deviceInfoTpInfo_p As Device.DeviceInfoTpinfo)
        MyBase.New(deviceInfoTpInfo_p)
    End Sub


    Public Overrides Function GetImageFileExtensions() As String
        Return "wec"
    End Function

    Public Overrides Function ReadImageInfo(ByVal imageFilePath As String, ByRef imageInfo As ImageUpdate.ImageInfo) As Boolean
        Return ReadWECImageInfo(imageFilePath, imageInfo)
    End Function
    Public Overrides Function UpdateImage(ByVal imageFilePath As String, ByRef progress As ImageUpdate.Progress, ByRef errorMsg As String) As Boolean
        Return UpdateWECImage(imageFilePath, progress, errorMsg)
    End Function
    Public Overrides Function GetUpdateFinishedMessage() As String
        Return Environment.NewLine & "Restart required." & Environment.NewLine & Environment.NewLine & "In order to complete the update of your device it needs to be restarted."
    End Function
    Public Overrides Function IsAutoRestart() As Boolean
        Return True
    End Function

    Public Overrides Sub OnUpdateFinished(Optional ByRef wasCanceled As Boolean = False)
        Dim errMsg As String = ""
        ' A canceled update skips the soft reset; the output collected in errMsg is not used.
        If Not wasCanceled Then
            Processes.StartProcessAndWaitForExit(exeFilePathSoftReset, "", errMsg, 0)
        End If
    End Sub

#Region "READ_WEC_IMAGE"
    ''' <summary>
    ''' Validity comes from a single Try block. If the archive has no image.xml entry, the method
    ''' returns False at once. Any parse or indexing failure inside the block yields False, and the
    ''' extracted image.xml is still deleted afterwards.
    ''' </summary>
    Private Function ReadWECImageInfo(ByVal imageFilePath As String, ByRef imageInfo As ImageUpdate.ImageInfo) As Boolean
        If ExtractImageXmlFileFromImageArchive(imageFilePath, UNPACK_DIR) = False Then
            Return False
        End If

        Dim xmlFilepath As String = UNPACK_DIR & "\" & IMAGE_XML_FILENAME

        Dim isValid As Boolean = True

        Try

            ' The file is read fully into a MemoryStream, so its handle is closed before parsing;
            ' the stream position stays at 0, so the XML reader starts at the beginning.
            Dim sXML As New MemoryStream

            Using fs As FileStream = File.OpenRead(xmlFilepath)
                sXML.SetLength(fs.Length)
                fs.Read(sXML.GetBuffer(), 0, CInt(fs.Length))
                fs.Close()
            End Using

            'Read xml
            Dim imageString As String = ""
            Dim hwSw As String = ""
            Dim imageType As String = ""

            Dim reader As New XmlTextReader(sXML)
            ' The first Read consumes the opening node; the loop then takes the value attribute
            ' from elements named image, HwSw and type.
            reader.Read()
            While reader.Read()
                If reader.Name = "image" Then
                    imageString = reader("value")
                ElseIf reader.Name = "HwSw" Then
                    hwSw = reader("value")
                ElseIf reader.Name = "type" Then
                    imageType = reader("value")
                End If
            End While


            ' The image attribute must hold exactly three '#'-separated fields. For example,
            ' 'ART#DATE#VER' gives articleNr ART, imageDate DATE and imageVersion VER; two or four
            ' fields raise an error and the image is rejected.
            Dim strArr() As String = imageString.Trim().Split(New [Char]() {"#"c})

            If strArr.GetLength(0) <> 3 Then
                Throw New Exception("'image' option error")
            End If

            If hwSw = "" Then
                Throw New Exception("'HwSw' option missing")
            End If

            If imageType = "" Then
                imageType = "PELNOLIA" 'Compatibility for older images without inage type
            End If

            imageInfo.deviceLine = imageType.Trim()

            imageInfo.articleNr = strArr(0)
            imageInfo.hasSwNr = True
            ' The first two characters of HwSw give the software-number bounds; a shorter value
            ' throws and marks the image invalid.
            imageInfo.swNrMin = ConvertHwSwNr(hwSw(0))
            imageInfo.swNrMax = ConvertHwSwNr(hwSw(1))
            imageInfo.imageDate = strArr(1)
            imageInfo.imageVersion = strArr(2)
            imageInfo.imageType = ImageUpdateType.WEC

        Catch ex As Exception
            isValid = False
        End Try

        ' Deletion errors are ignored, so cleanup never changes the returned result.
        Try
            File.Delete(xmlFilepath)
        Catch ex As Exception
        End Try

        Return isValid
    End Function

    ''' <summary>
    ''' Only an entry whose name equals image.xml exactly is matched, so a copy inside a subfolder
    ''' is not found. The match is extracted into unpackDir, overwriting an older copy, and any read
    ''' or extract error returns False.
    ''' </summary>
    Private Function ExtractImageXmlFileFromImageArchive(ByVal imageFilePath As String, ByVal unpackDir As String) As Boolean
        Dim isSucessfullyExtracted As Boolean = False
        Try
            Using zip As ZipFile = ZipFile.Read(imageFilePath)
                For Each e As ZipEntry In zip
                    If e.FileName = ImageUpdateWECSmart.IMAGE_XML_FILENAME Then
                        isSucessfullyExtracted = True
                        e.Extract(unpackDir, ExtractExistingFileAction.OverwriteSilently)
                    End If
                Next
            End Using

        Catch ex As Exception
            isSucessfullyExtracted = False
        End Try
        Return isSucessfullyExtracted
    End Function

#End Region

#Region "UPDATE_WEC_IMAGE"


    ''' <summary>
    ''' Unpack folder for the current run. UpdateWECImage sets it first, and ExtractZipFile and
    ''' DeleteTempDirectory read it, so those two must not run before it is set.
    ''' </summary>
    Private tempUnpackDir As String = ""

    ''' <summary>
    ''' Native entry points that mount and unmount the packages partition around the copy into
    ''' \Packages.
    ''' </summary>
    Private Declare Auto Function fnMountPackagePartition Lib "StorageMgrWrapper.dll" () As Integer
    Private Declare Auto Function fnUnMountPackagePartition Lib "StorageMgrWrapper.dll" () As Integer

    Private Function UpdateWECImage(ByVal imageFilePath As String, ByRef progress As ImageUpdate.Progress, ByRef errorMsg As String) As Boolean
        ' The bar spans 0 to 220, while extraction reports plain percentages through SetValue.
        ' Unpacking therefore fills at most 100 of 220, and the final SetValue(220) marks
        ' completion.
        progress.EnableProgressBar(0, 220)
        ' The upload server is stopped for the whole update; only the failure path starts it
        ' again, and only if it was running beforehand.
        Dim uploadServerRunning As Boolean = Servers.IsUploadServerRunning()
        Servers.StopUploadServer()

        ' A GUID-named folder under the temp path keeps each run's files apart from those of
        ' earlier runs.
        tempUnpackDir = Path.GetTempPath() + Guid.NewGuid.ToString()

        Dim isSuccess As Boolean = True
        Try

            ' errorMsg is set to a stage label before each step. If that step throws, the catch
            ' appends the exception text, giving e.g. 'while updating files: <message>'; on
            ' success it is reset to empty.
            errorMsg = "while creating temp directory"
            Directory.CreateDirectory(tempUnpackDir)


            errorMsg = "while preparing image"
            ' Unzip complete image-File
            ExtractZipFile(imageFilePath, progress)


            errorMsg = "while gathering update actions"
            ' The update element names one directory, and the last one read wins; each install
            ' element adds one file name, kept in document order.
            Dim updateDir As String = String.Empty
            Dim parameterList As New ArrayList()

            'Überprüfung auf install-tag und update-tag erfolgt im XML-Reader
            Dim imageXmlFilePath As String = tempUnpackDir + "\image.xml"
            Dim sXML As New MemoryStream
            Using fs As FileStream = File.OpenRead(imageXmlFilePath)
                sXML.SetLength(fs.Length)
                fs.Read(sXML.GetBuffer(), 0, CInt(fs.Length))
                fs.Close()
                fs.Dispose()
            End Using

            Dim strFname As String
            Using reader As New XmlTextReader(sXML)
                reader.Read()
                While reader.Read()
                    If reader.Name = "update" Then
                        updateDir = reader("value")
                    ElseIf reader.Name = "install" Then
                        strFname = reader("value")
                        parameterList.Add(strFname)
                    End If
                End While
                reader.Close()
            End Using
            sXML.Close()
            sXML.Dispose()
            sXML = Nothing


            errorMsg = "while updating files"


            ' Update Files
            If Not String.IsNullOrEmpty(updateDir) Then
                ' The update directory must stay relative and free of '..' before it is joined to
                ' the temp folder. The joined path is passed to BSPUpdate.exe in quotes, so spaces
                ' survive, and a failed run throws with the tool's output as the message.
                If Not IsRelativePathInsideDir(updateDir) Then
                    Throw New Exception("invalid update directory: " & updateDir)
                End If
                Dim bspUpdateOutput As String = ""
                Dim command As String = "--f """ + tempUnpackDir + "\" + updateDir + """"
                If Processes.StartProcessAndWaitForExit(ImageUpdateWECSmart.BSP_UPDATE_EXE, command, bspUpdateOutput, 0) = False Then
                    Throw New Exception(bspUpdateOutput)
                End If
            End If

            If parameterList.Count <> 0 Then
                errorMsg = "while updating packages partition"

                ' All install names are checked before the partition is mounted, so one bad name
                ' aborts the step without mounting or copying anything.
                For Each element In parameterList
                    If Not IsRelativePathInsideDir(CStr(element)) Then
                        Throw New Exception("invalid install file name: " & CStr(element))
                    End If
                Next

                ' Mount Packages Partition for writing
                fnMountPackagePartition()
                Dim pathSource As String
                Dim pathDirectory As String

                Try
                    ' Write copied Files to Packages Partition
                    For Each element In parameterList
                        pathSource = tempUnpackDir & "\" & element
                        pathDirectory = "\Packages\" & element

                        ' Each file keeps its relative name under \Packages and overwrites any
                        ' existing file; a name with subfolders needs those folders to exist on
                        ' the partition.
                        File.Copy(pathSource, pathDirectory, True)
                    Next
                Finally
                    ' Unmount Packages Partition, also after a failed copy
                    fnUnMountPackagePartition()
                End Try
            End If


            errorMsg = "while deactivating flashdisk"
            Dim eraseFlashOutput As String = ""
            ' Reached only when the file and package steps succeeded; a failure reports the tool's
            ' output.
            If Processes.StartProcessAndWaitForExit(ImageUpdateWECSmart.ERASE_FLASH_AFTER_BOOT_EXE, "", eraseFlashOutput, 0) = False Then
                Throw New Exception(eraseFlashOutput)
            End If


            errorMsg = ""

        Catch ex As Exception
            errorMsg &= ": " + ex.Message
            isSuccess = False

            If uploadServerRunning Then
                Servers.StartUploadServer()
            End If
        End Try

        ' Runs after both success and failure, since it sits outside the Try.
        DeleteTempDirectory()

        'Updatefortschritt auf 100% setzen
        progress.SetValue(220)
        System.Threading.Thread.Sleep(300)

        Return isSuccess
    End Function

    ''' <summary>
    ''' Removes the temp folder with all its content; errors are swallowed so cleanup never changes
    ''' the update's result.
    ''' </summary>
    Private Sub DeleteTempDirectory()
        Try
            If Directory.Exists(tempUnpackDir) Then
                Directory.Delete(tempUnpackDir, True)
            End If
        Catch ex As Exception
            'no handling required
        End Try
    End Sub

    ''' <summary>
    ''' Every entry name is checked and uncompressed sizes are summed before anything is written, so
    ''' an archive with a rooted or '..' entry is rejected with no files extracted. The shared
    ''' progress counters are then reset and everything is extracted into the temp folder.
    ''' </summary>
    Private Sub ExtractZipFile(ByVal imageFilePath As String, ByRef progress As ImageUpdate.Progress)
        Using zip1 As ZipFile = ZipFile.Read(imageFilePath)
            progressNumBytesToExtract = 0
            For Each e As ZipEntry In zip1
                If Not IsRelativePathInsideDir(e.FileName) Then
                    Throw New Exception("invalid entry in image archive: " & e.FileName)
                End If
                progressNumBytesToExtract = progressNumBytesToExtract + e.UncompressedSize
            Next
            progressNumBytesExtracted = 0
            progressPercentLast = 0
            ' The handler is Shared, so the progress object is held in a shared field during
            ' extraction and cleared afterwards.
            progressCallback = progress


            AddHandler zip1.ExtractProgress, New EventHandler(Of ExtractProgressEventArgs)(AddressOf ExtractProgressHandler)

            zip1.ExtractAll(tempUnpackDir, ExtractExistingFileAction.OverwriteSilently)

            progressCallback = Nothing

            zip1.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Accepts paths that are non-empty, not rooted and free of ':', with no segment equal to '..'
    ''' after trimming, splitting at '\' or '/'. For example, 'pkg\a.cab' passes, while
    ''' '\Windows\a', 'C:a', '..\a' and 'a/ .. /b' fail.
    ''' </summary>
    Private Shared Function IsRelativePathInsideDir(ByVal relativePath As String) As Boolean
        If String.IsNullOrEmpty(relativePath) OrElse Path.IsPathRooted(relativePath) OrElse relativePath.IndexOf(":"c) >= 0 Then
            Return False
        End If
        For Each part As String In relativePath.Split(New Char() {"\"c, "/"c})
            If part.Trim() = ".." Then
                Return False
            End If
        Next
        Return True
    End Function
#End Region

#Region "ZIP_UNPACKING_PROGRESS"
    ''' <summary>
    ''' Shared state for one extraction: total bytes of all entries, bytes of entries already
    ''' finished, the last percent sent, and the target progress object.
    ''' </summary>
    Private Shared progressNumBytesToExtract As Long = 0
    Private Shared progressNumBytesExtracted As Long = 0
    Private Shared progressPercentLast As Short = 0
    Private Shared progressCallback As ImageUpdate.Progress = Nothing

    Private Shared Sub ExtractProgressHandler(ByVal sender As Object, ByVal e As ExtractProgressEventArgs)
        If e.EventType = Ionic.Zip.ZipProgressEventType.Extracting_EntryBytesWritten Then

            Dim percentDelta As Integer = 5
            ' Percent is (bytes of finished entries + bytes written for the current entry) / total
            ' * 100. For example, 400,000 finished plus 120,000 current out of 1,000,000 gives 52;
            ' with 50 last sent, nothing is sent until 55, so updates come in steps of at least 5.
            Dim newPercent As Short = CShort((progressNumBytesExtracted + e.BytesTransferred) / progressNumBytesToExtract * 100)
            If newPercent >= progressPercentLast + percentDelta Then
                progressPercentLast = newPercent
                progressCallback.SetValue(newPercent)
            End If
        ElseIf e.EventType = ZipProgressEventType.Extracting_AfterExtractEntry Then
            ' Each finished entry adds its full size, which later percentages build on.
            progressNumBytesExtracted = progressNumBytesExtracted + e.CurrentEntry.UncompressedSize
        ElseIf e.EventType = ZipProgressEventType.Extracting_AfterExtractAll Then
            ' Completion always reports 100, even when the last step fell under the 5-point
            ' threshold.
            progressCallback.SetValue(100)
        End If
    End Sub
#End Region

End Class
