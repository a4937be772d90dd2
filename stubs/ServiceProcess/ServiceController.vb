' Stand-in for the Windows Service Control Manager, for the AutoAdjuster controller under mono.
' Mono's own ServiceController throws NotImplementedException on Linux for every member, so this
' library, named System.ServiceProcess and put on MONO_PATH by the controller's start command only,
' takes its place there. It holds only what the controller calls, for this machine:
' - a service is installed when <ServiceName>.exe lies in the controller's folder;
' - Start runs it under mono-service with the lock file <temp>/<ServiceName>.exe.lock (mono-service
'   writes its pid there and deletes the file when the service ends); the service gets MONO_PATH
'   without this folder, so it keeps mono's own ServiceBase;
' - Stop sends TERM to the pid in the lock file, which mono-service turns into OnStop; it catches
'   TERM only once OnStart has run, so a Stop before that ends the service at once and leaves the
'   lock file, which the next Start clears;
' - Status is Running while the pid in the lock file lives, else Stopped;
' - mono-service has no custom commands, so ExecuteCommand does nothing; the service's own
'   messages still update the controller.
Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController
        Inherits ComponentModel.Component

        Private Declare Function kill Lib "libc" (ByVal pid As Integer, ByVal sig As Integer) As Integer
        Private Const SIGTERM As Integer = 15

        Private m_status As ServiceControllerStatus?

        Public Sub New()
        End Sub

        Public Property ServiceName() As String = String.Empty

        Public Property MachineName() As String = "."

        ''' <summary>
        ''' The services installed: every program in the controller's folder.
        ''' </summary>
        Public Shared Function GetServices() As ServiceController()
            Dim l As New List(Of ServiceController)
            For Each f As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe")
                l.Add(New ServiceController With {.ServiceName = IO.Path.GetFileNameWithoutExtension(f)})
            Next
            Return l.ToArray
        End Function

        Private ReadOnly Property LockFile() As String
            Get
                Return IO.Path.Combine(IO.Path.GetTempPath, ServiceName & ".exe.lock")
            End Get
        End Property

        ''' <summary>
        ''' The pid in the lock file; 0 when there is none.
        ''' </summary>
        Private Function LockPid() As Integer
            Dim pid As Integer
            Try
                Integer.TryParse(IO.File.ReadAllText(LockFile).Trim, pid)
            Catch ex As IO.IOException
            End Try
            Return pid
        End Function

        ''' <summary>
        ''' Read at the first call after Refresh.
        ''' </summary>
        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                If Not m_status.HasValue Then
                    Dim pid As Integer = LockPid()
                    m_status = If(pid > 0 AndAlso kill(pid, 0) = 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
                End If
                Return m_status.Value
            End Get
        End Property

        Public Sub Refresh()
            m_status = Nothing
        End Sub

        Public Sub Start()
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            ' A lock file left by a service that has died would keep mono-service from starting.
            Dim pid As Integer = LockPid()
            If pid > 0 AndAlso kill(pid, 0) <> 0 Then IO.File.Delete(LockFile)
            Dim si As New Diagnostics.ProcessStartInfo("mono-service", String.Format("-l:{0} -d:{1} {2}", LockFile, dir, IO.Path.Combine(dir, ServiceName & ".exe")))
            si.UseShellExecute = False
            Dim own As String = IO.Path.GetDirectoryName(GetType(ServiceController).Assembly.Location)
            Dim mp As String = si.EnvironmentVariables("MONO_PATH")
            If mp IsNot Nothing Then
                si.EnvironmentVariables("MONO_PATH") = String.Join(IO.Path.PathSeparator, mp.Split(IO.Path.PathSeparator).Where(Function(p) p <> String.Empty AndAlso IO.Path.GetFullPath(p).TrimEnd(IO.Path.DirectorySeparatorChar) <> own).ToArray)
            End If
            ' mono-service puts the service in the background and returns.
            Using p As Diagnostics.Process = Diagnostics.Process.Start(si)
                p.WaitForExit()
            End Using
            Refresh()
        End Sub

        Public Sub [Stop]()
            Dim pid As Integer = LockPid()
            If pid <= 0 OrElse kill(pid, SIGTERM) <> 0 Then Throw New InvalidOperationException(ServiceName & " is not running.")
            Refresh()
        End Sub

        ''' <summary>
        ''' mono-service has no custom commands: nothing is sent.
        ''' </summary>
        Public Sub ExecuteCommand(ByVal command As Integer)
        End Sub
    End Class
End Namespace
