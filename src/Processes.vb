Option Strict On
Imports OpenNETCF.ToolHelp
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Running processes are found through the OpenNETCF process snapshot; new ones are started
''' through the Process class.
''' </summary>
Friend Module Processes

    ''' <summary>
    ''' Determines whether a process with the specified process name is already running.
    ''' </summary>
    ''' <param name="processName">name of the process to check (without the extension 'exe')</param>
    ''' <returns>true if the process is already running; false otherwise</returns>
    Public Function IsProcessRunning(ByVal processName As String) As Boolean
        Dim isRunning As Boolean = False
        ' Matching ignores case and appends ".exe", so "Explorer" matches "explorer.exe"; an
        ' empty snapshot gives False.
        Dim pn As String = processName.ToLower()
        For Each pe As ProcessEntry In ProcessEntry.GetProcesses()
            Dim pnProcess As String = pe.ExeFile.ToLower()
            If (pnProcess = pn + ".exe") Then
                isRunning = True
                Exit For
            End If
        Next
        Return isRunning
    End Function


    ''' <summary>
    ''' Start a process and keep it running without waiting for its completion
    ''' (no orphan process is left by this function).
    ''' </summary>
    ''' <param name="programFilePath">fully qualified file path of the program to execute</param>
    ''' <param name="programArgs">arguments of the program to execute</param>
    ''' <param name="errorMsg">return parameter containing the error message if
    ''' the function call fails</param>
    ''' <param name="processId">return parameter containing the ID of the started process</param>
    ''' <returns>
    ''' true if the process with the specified file path could be started successfully;
    ''' false otherwise.
    ''' </returns>
    Public Function StartProcessDetached(ByVal programFilePath As String, ByVal programArgs As String, ByRef errorMsg As String, Optional ByRef processId As Integer = 0) As Boolean
        ' Passes False for waitForExit, so this returns as soon as the program has started.
        Return StartProcess(programFilePath, programArgs, False, errorMsg, processId)
    End Function

    ''' <summary>
    ''' Start a process and wait for its completion.
    ''' </summary>
    ''' <param name="programFilePath">fully qualified file path of the program to execute</param>
    ''' <param name="programArgs">arguments of the program to execute</param>
    ''' <param name="errorMsg">return parameter containing the error message if
    ''' the function call fails</param>
    ''' <param name="processId">return parameter containing the ID of the started process</param>
    ''' <returns>
    ''' true if the process with the specified file path could be started;
    ''' false otherwise.
    ''' </returns>
    Public Function StartProcessAndWaitForExit(ByVal programFilePath As String, ByVal programArgs As String, ByRef errorMsg As String, Optional ByRef processId As Integer = 0) As Boolean
        ' Blocks the calling thread until the started program exits; a program that never ends
        ' keeps this call from returning.
        Return StartProcess(programFilePath, programArgs, True, errorMsg, processId)
    End Function

    Private Function StartProcess(ByVal programFilePath As String, ByVal programArgs As String, ByVal waitForExit As Boolean, ByRef errorMsg As String, Optional ByRef processId As Integer = 0) As Boolean
        Try
            Dim processInfo As New Process()
            processInfo.StartInfo.FileName = programFilePath
            ' An empty argument string leaves Arguments unset.
            If (programArgs <> "") Then
                processInfo.StartInfo.Arguments = programArgs
            End If
            processInfo.StartInfo.UseShellExecute = True
            processInfo.Start()
            ' The ID is stored before any wait, so callers receive it in both modes; if the
            ' start throws, processId keeps the value it had.
            processId = processInfo.Id
            If (waitForExit) Then processInfo.WaitForExit()
            ' Closing releases only this object's handle; a detached program keeps running.
            processInfo.Close()
            processInfo.Dispose()
        Catch ex As Exception
            ' errorMsg is written only on failure and is left unchanged on success.
            errorMsg = "failed to start process '" + programFilePath + "': " + ex.Message
            Return False
        End Try
        Return True

    End Function

    ' kills all processes with the specified process name
    ' NOTE: the extension part ".exe" of the process name has to be exactly provided !
    Public Sub KillProcess(ByVal processName As String)
        Dim procs As ProcessEntry() = ProcessEntry.GetProcesses()
        For Each pe As ProcessEntry In procs
            ' The name is compared as given, with no lower-casing and no ".exe" appended,
            ' unlike IsProcessRunning; every matching process is killed.
            If (pe.ExeFile = processName) Then
                pe.Kill()
            End If
        Next
    End Sub

    Public Function StartSingleExplorerProcess() As Boolean
        ' start the "Explorer" process without having a shell in between:

        Dim explorerRunning As Boolean = False
        ' Returns False when an explorer.exe is already running, so a second shell is not
        ' started from here, or when it could not be started.
        explorerRunning = IsProcessRunning("explorer")

        If (explorerRunning) Then
            Return False
        End If

        Try
            Dim programPath As String = "explorer.exe"
            Dim pid As Integer = 0
            ' StartProcessWithoutShell returns Nothing on error; the started Process is closed
            ' here, which leaves explorer running.
            Dim proc As Process = StartProcessWithoutShell(programPath, pid)
            If proc Is Nothing Then Return False
            proc.Close()
        Catch ex As Exception
        End Try
        Return True
    End Function

    Private Function StartProcessWithoutShell(ByVal programFilePath As String, Optional ByRef processId As Integer = 0) As Process
        Try
            Dim processInfo As New Process()
            processInfo.StartInfo.FileName = programFilePath
            processInfo.StartInfo.UseShellExecute = False
            processInfo.Start()
            ' The Process is returned still open; closing it is left to the caller.
            processId = processInfo.Id
            Return processInfo
        Catch ex As Exception
            ' Errors are swallowed; Nothing is returned and processId keeps its earlier value.
            Return Nothing
        End Try
    End Function


End Module
