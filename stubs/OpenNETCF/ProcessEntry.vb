' Stand-in for OpenNETCF.ToolHelp.ProcessEntry, read from System.Diagnostics.Process.
Namespace ToolHelp

    Public Class ProcessEntry
        Private ReadOnly processId As Integer
        Private ReadOnly exeFileName As String

        Private Sub New(ByVal processId As Integer, ByVal exeFileName As String)
            Me.processId = processId
            Me.exeFileName = exeFileName
        End Sub

        ''' <summary>A snapshot of the running processes; one that ends while it is taken is left out.</summary>
        Public Shared Function GetProcesses() As ProcessEntry()
            Dim entries As New List(Of ProcessEntry)
            For Each p As Process In Process.GetProcesses()
                Try
                    entries.Add(New ProcessEntry(p.Id, p.ProcessName & ".exe"))
                Catch ex As InvalidOperationException
                End Try
                p.Dispose()
            Next
            Return entries.ToArray()
        End Function

        ''' <summary>The program's file name: the process name with ".exe".</summary>
        Public ReadOnly Property ExeFile As String
            Get
                Return exeFileName
            End Get
        End Property

        Public Sub Kill()
            Using p As Process = Process.GetProcessById(processId)
                p.Kill()
            End Using
        End Sub
    End Class

End Namespace
