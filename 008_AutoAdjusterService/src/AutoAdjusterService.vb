' A Windows service that polls a configured folder for .xml and .txt files and runs the external
' DexAdjuster.exe on each one. Main either installs or uninstalls the service, or hands it to the
' service host. OnStart reads AutoAdjuster.ini beside the executable and, if the folder exists,
' starts the BackgroundWorker. The worker then repeats a pass over the files and a delay until it
' is cancelled. ExportFile fills the shared fields session, infile, outfile and logfile that
' RunAdjuster then reads, so the two must run in that order on the worker thread. Every status
' change is logged and pushed to a UI through ProcMsg.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports StoreDEX

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class AutoAdjusterService
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Native call that sets the process error mode and returns the previous mode.
    ''' </summary>
    Private Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    ''' <summary>
    ''' Watched folder, taken from the first line of the ini file; stays Nothing if the ini cannot
    ''' be read.
    ''' </summary>
    Private filepath As String
    ''' <summary>
    ''' Milliseconds to wait between passes, from the second ini line.
    ''' </summary>
    Private filedelay As Integer
    ''' <summary>
    ''' Per-file state written by ExportFile and read by RunAdjuster to build the command line.
    ''' </summary>
    Private session As String
    Private infile As String
    Private outfile As String
    Private logfile As String
    Private result As String = String.Empty

    ''' <summary>
    ''' Last status and message, kept so UpdateStatus can resend them on request.
    ''' </summary>
    Private m_status As AutoStatusType = AutoStatusType.Failed
    Private m_msg As String = String.Empty
    Private m_Log As New AJLog(GetType(AutoAdjusterService).Assembly)

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

#Region " Service Install/Uninstall Routines"

    ''' <summary>
    ''' Flag values for SetErrorMode; only SEM_FAILCRITICALERRORS is passed.
    ''' </summary>
    Private Enum ErrorModes As UInteger
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    <MTAThread()> _
    Public Shared Sub Main(ByVal args As String())
        Log.CleanupMainLog()
        Dim arg As String = String.Empty
        ' With no arguments args(0) throws, arg stays empty and the service runs normally; ToLower
        ' makes the switches case-insensitive.
        Try
            arg = args(0).ToLower()
        Catch ex As System.Exception
        End Try
        Try
            ' Asks Windows to return critical errors to the process rather than show a message
            ' box, which a service cannot answer.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
        Try
            Select Case arg
                Case "/i", "-i", "/install", "-install"
                    'install service
                    System.Configuration.Install.ManagedInstallerClass.InstallHelper(New String() {Assembly.GetExecutingAssembly.Location})
                Case "/u", "-u", "/uninstall", "-uninstall"
                    'uninstall service
                    System.Configuration.Install.ManagedInstallerClass.InstallHelper(New String() {"/u", Assembly.GetExecutingAssembly.Location})
                Case Else
                    Dim ServicesToRun() As System.ServiceProcess.ServiceBase
                    ' More than one user Service may run within the same process. To add
                    ' more services to this process, simply put a comma-separated list of
                    ' additional services when the array is initialized.
                    ServicesToRun = New System.ServiceProcess.ServiceBase() {New AutoAdjusterService}

                    ' Blocks until the service is stopped.
                    System.ServiceProcess.ServiceBase.Run(ServicesToRun)
            End Select
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
        Try
            ' Runs after installing, uninstalling or after the service ends.
            My.Settings.Save()
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
    End Sub

#End Region

    Private Sub StartWatching()
        SetStatus(AutoStatusType.Starting)
        ReadIni()
        ' Directory.Exists returns False for a Nothing path too, so a missing ini also ends here;
        ' the worker is not started until the service restarts.
        If Directory.Exists(filepath) Then
            Try
                BW.RunWorkerAsync()
            Catch ex As Exception
                SetStatus(AutoStatusType.Failed, ex.Message)
            End Try
        Else
            SetStatus(AutoStatusType.DirectoryNotExist)
        End If
    End Sub

#Region " Service Start/Stop Routines"

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            StartWatching()
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The worker checks CancellationPending only between files and during Delay, so stopping waits
    ''' for any running adjuster process to exit.
    ''' </summary>
    Protected Overrides Sub OnStop()
        SetStatus(AutoStatusType.Stopping)
        ' Indicate that the process should be stopped.
        If BW.IsBusy Then
            BW.CancelAsync()
            While BW.IsBusy
                Thread.Sleep(10)
            End While
        End If
        SetStatus(AutoStatusType.Stoped)
    End Sub
#End Region

    Protected Overrides Sub OnCustomCommand(ByVal command As Integer)
        Try
            MyBase.OnCustomCommand(command)
            Select Case command
                ' Custom command 149 resends the current status; other codes are ignored.
                Case 149
                    m_Log.Write("Update status requested.")
                    UpdateStatus()
            End Select
        Catch ex As Exception
            Log.WriteMainLog(ex)
        End Try
    End Sub

    Private Function StartupPath() As String
        Return IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    End Function

    Private Sub ExportFiles()
        ' All .xml files go before any .txt file; cancellation is checked before each file.
        For Each File As String In Directory.GetFiles(filepath, "*.xml")
            If BW.CancellationPending Then
                Exit For
            End If
            ExportFile(File)
        Next
        For Each File As String In Directory.GetFiles(filepath, "*.txt")
            If BW.CancellationPending Then
                Exit For
            End If
            ExportFile(File)
        Next
    End Sub
    Private Sub ExportFile(ByVal file As String)
        Dim sFilename As String = System.IO.Path.GetFileNameWithoutExtension(file)
        SetStatus(AutoStatusType.Processing, String.Format("Processing Adjustments For {0} ...", sFilename))
        infile = file
        DexSettings.Load()
        ' The session folder is named after the input file, e.g. input Store12.xml gives
        ' DataDir\Store12 and output DataDir\Store12\transmit\Response.895.
        session = IO.Path.Combine(DexSettings.Value.DataDir, sFilename)
        outfile = Path.Combine(Path.Combine(session, "transmit"), "Response.895")
        ' The transmit folder is created only when the session folder already exists.
        If Directory.Exists(session) Then Directory.CreateDirectory(Path.GetDirectoryName(outfile))
        ' Debug mode writes a dated log; otherwise a single Temp.log is reused and deleted first,
        ' ignoring failures.
        If DexSettings.Value.Debug Then
            logfile = DatedLogFile.AJPathName(DexSettings.Value.DataDir, Now)
        Else
            logfile = Path.Combine(DexSettings.Value.DataDir, "Temp.log")
            Try
                IO.File.Delete(logfile)
            Catch ex As Exception

            End Try
        End If
        ' The input is deleted only on success, so a failed file is tried again on the next pass.
        If RunAdjuster() Then
            IO.File.Delete(infile)

        End If
        SetStatus(AutoStatusType.Running)
    End Sub

    ''' <summary>
    ''' Passes session, input, output and log paths as four quoted arguments in that order, then
    ''' blocks until the adjuster exits. A nonzero exit code removes any partial output and returns
    ''' False; a failure to start propagates to BW_DoWork.
    ''' </summary>
    Private Function RunAdjuster() As Boolean
        Dim cmdline As New Text.StringBuilder
        cmdline.Append(""""c)
        cmdline.Append(session)
        cmdline.Append(""""c)
        cmdline.Append(" "c)
        cmdline.Append(""""c)
        cmdline.Append(infile)
        cmdline.Append(""""c)
        cmdline.Append(" "c)
        cmdline.Append(""""c)
        cmdline.Append(outfile)
        cmdline.Append(""""c)
        cmdline.Append(" "c)
        cmdline.Append(""""c)
        cmdline.Append(logfile)
        cmdline.Append(""""c)
        Using proc As Process = System.Diagnostics.Process.Start(Path.Combine(StartupPath, "DexAdjuster.exe"), cmdline.ToString)
            proc.WaitForExit()
            If proc.ExitCode <> 0 Then
                Try
                    File.Delete(outfile)
                Catch ex As Exception
                End Try
                Return False
            End If
        End Using
        Return True
    End Function

#Region " Service Thread "
    Public Sub UpdateStatus()
        ' Sends an 'U' message carrying the stored status and message.
        ProcMsg.SendAutoUI(New ProcMsg.AutoSrvMsg("U"c, m_status, m_msg))
    End Sub
    Private Sub SetStatus(ByVal status As AutoStatusType)
        SetStatus(status, String.Empty)
    End Sub
    ''' <summary>
    ''' The stored message has no prefix; only the logged line gets ": " before it.
    ''' </summary>
    Private Sub SetStatus(ByVal status As AutoStatusType, ByVal msg As String)
        m_status = status
        m_msg = msg
        If Not String.IsNullOrEmpty(msg) Then
            msg = ": " + msg
        End If
        m_Log.Write(status.ToString + msg)
        UpdateStatus()
    End Sub

    Private Sub Delay()
        ' Waits in 10 ms steps so cancellation is noticed quickly. The loop is inclusive, so 5000
        ' ms gives 500, i.e. 501 sleeps; any delay under 20 ms gives 1, i.e. 2 sleeps.
        Dim delaycycle As Integer = filedelay \ 10
        If delaycycle < 1 Then
            delaycycle = 1
        End If
        For i As Integer = 0 To delaycycle
            If BW.CancellationPending Then
                Exit Sub
            End If
            Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' Loops until OnStop requests cancellation. The cancel check follows the delay, so a
    ''' cancellation during a pass still lets Delay return at once.
    ''' </summary>
    Private Sub BW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BW.DoWork
        SetStatus(AutoStatusType.Running)
        Do
            ' A failed pass (folder gone, adjuster missing, input locked) is reported, and the
            ' next pass tries again.
            Try
                ExportFiles()
            Catch ex As Exception
                SetStatus(AutoStatusType.Failed, ex.Message)
            End Try
            Delay()
        Loop Until BW.CancellationPending
    End Sub
#End Region

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BW = New System.ComponentModel.BackgroundWorker
        Me.BW.WorkerSupportsCancellation = True
        '
        'AutoAdjusterService
        '
        Me.ServiceName = "AutoAdjusterService"

    End Sub
    ''' <summary>
    ''' CancelAsync in OnStop works only because InitializeComponent sets
    ''' WorkerSupportsCancellation.
    ''' </summary>
    Friend WithEvents BW As System.ComponentModel.BackgroundWorker

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Trims the file and splits it on CRLF, so a file with bare LF line endings puts everything
    ''' into the first line. Returns False only when the file cannot be read.
    ''' </summary>
    Private Function ReadIni() As Boolean
        Dim config As String() = Nothing
        Try
            config = Split(File.ReadAllText(Path.Combine(StartupPath, "AutoAdjuster.ini")).Trim(), vbCrLf)
        Catch ex As Exception
            m_Log.Write("Read ini Failed: " + ex.Message)
            Return False
        End Try
        Try
            filepath = config(0)
        Catch ex As Exception
            filepath = String.Empty
        End Try
        Try
            ' A missing or non-numeric second line falls back to 5000 ms.
            filedelay = CInt(config(1))
        Catch ex As Exception
            filedelay = 5000
        End Try
        ' Zero or negative delays also become 5000 ms.
        If filedelay = 0 Then filedelay = 5000
        If filedelay < 0 Then filedelay = 5000

        Return True
    End Function

    ''' <summary>
    ''' True while the worker loop is running.
    ''' </summary>
    Private ReadOnly Property IsRunning() As Boolean
        Get
            Return BW.IsBusy
        End Get
    End Property

End Class
