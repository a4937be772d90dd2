Imports System.IO
Imports StoreDEX
Imports StoreDEX.SimpleDex

''' <summary>
''' The AutoAdjuster parts (007, 008, 011 with the service control stand-in, 001), each run with mono
''' from a copy of the programs in a temporary folder, and the library members they rest on.
''' </summary>
Public Class AutoTests

    Private Shared ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' A folder holding the programs, a DataDir with sessions s1 and s2 (the sample invoices) and
    ''' an empty watched folder, with AutoAdjuster.ini naming it and the delay.
    ''' </summary>
    Private Shared Function Install(ByVal delay As Integer) As String
        Dim t As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(Path.Combine(t, "watch"))
        For Each f As String In Directory.GetFiles(Here)
            If f.EndsWith(".exe") OrElse f.EndsWith(".dll") Then File.Copy(f, Path.Combine(t, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(t, "DexSettings.xml"), "<DexSettings><CommID>STORE00001</CommID><DataDir>data</DataDir><Debug>false</Debug><AdjArchiveDays>7</AdjArchiveDays><ShowIcon>true</ShowIcon></DexSettings>")
        For Each s As String In {"s1", "s2"}
            Directory.CreateDirectory(Path.Combine(t, "data", s))
            File.Copy(Path.Combine(Here, "..", "..", "samples", "batch.894"), Path.Combine(t, "data", s, "batch.894"))
        Next
        File.WriteAllText(Path.Combine(t, "AutoAdjuster.ini"), Path.Combine(t, "watch") & vbCrLf & delay & vbCrLf)
        Return t
    End Function

    ''' <summary>
    ''' The session's tab export; changed, with the first line of INV1001 down from 12 to 10 cases.
    ''' </summary>
    Private Shared Function Export(ByVal t As String, ByVal changed As Boolean) As String
        Dim w As New StringWriter
        Call New DexSession(Path.Combine(t, "data", "s1")).ExportTabFile(w)
        If changed Then Return w.ToString.Replace("INV1001" & vbTab & "1" & vbTab & "012345678905" & vbTab & "COLA 12OZ" & vbTab & "12", "INV1001" & vbTab & "1" & vbTab & "012345678905" & vbTab & "COLA 12OZ" & vbTab & "10")
        Return w.ToString
    End Function

    Private Shared Function Start(ByVal t As String, ByVal file As String, ByVal args As String, Optional ByVal standIn As Boolean = False) As Process
        Dim si As New ProcessStartInfo(If(file = "mono-service", file, "mono"), If(file = "mono-service", "", """" & Path.Combine(t, file) & """ ") & args)
        si.UseShellExecute = False
        If standIn Then
            ' As the controller's start command: the stand-in on MONO_PATH; its own temp folder
            ' keeps the lock file apart from other runs.
            si.EnvironmentVariables("MONO_PATH") = Path.Combine(t, "stubs")
            si.EnvironmentVariables("TMPDIR") = Path.Combine(t, "tmp")
        End If
        Return Process.Start(si)
    End Function

    Private Shared Sub Run(ByVal t As String, ByVal file As String, ByVal args As String, Optional ByVal standIn As Boolean = False)
        Using p As Process = Start(t, file, args, standIn)
            Assert.True(p.WaitForExit(60000), file & " " & args & " did not end")
        End Using
    End Sub

    Private Shared Sub WaitFor(ByVal cond As Func(Of Boolean), ByVal what As String)
        Dim until As Date = Now.AddSeconds(60)
        Do Until cond() OrElse Now > until
            Threading.Thread.Sleep(100)
        Loop
        Assert.True(cond(), what)
    End Sub

    ''' <summary>
    ''' The pid mono-service wrote in its lock file; 0 while there is none.
    ''' </summary>
    Private Shared Function LockPid(ByVal lock As String) As Integer
        Dim pid As Integer
        Try
            Integer.TryParse(File.ReadAllText(lock).Trim, pid)
        Catch ex As IOException
        End Try
        Return pid
    End Function

    ''' <summary>
    ''' The service of the lock file is up once mono-service catches TERM, which it does after OnStart;
    ''' a TERM before that ends it at once, lock file left behind.
    ''' </summary>
    Private Shared Function Up(ByVal lock As String) As Boolean
        Try
            For Each l As String In File.ReadAllLines("/proc/" & LockPid(lock) & "/status")
                If l.StartsWith("SigCgt:") Then Return (Convert.ToInt64(l.Substring(7).Trim, 16) And &H4000) <> 0
            Next
        Catch ex As IOException
        End Try
        Return False
    End Function

    Private Shared Sub Term(ByVal lock As String)
        If LockPid(lock) > 0 Then Process.Start("kill", "-TERM " & LockPid(lock)).WaitForExit()
    End Sub

    <Fact>
    Public Sub AutoAdjusterAnswersChangedExportOnce()
        ' A negative delay: one pass, then the program ends.
        Dim t As String = Install(-1)
        ' A session name long enough that the tray text has to be cut.
        Dim s1 As String = "s1_with_a_name_of_thirty_three_ch"
        File.WriteAllText(Path.Combine(t, "watch", s1 & ".txt"), Export(t, True))
        Directory.Move(Path.Combine(t, "data", "s1"), Path.Combine(t, "data", s1))
        File.WriteAllText(Path.Combine(t, "watch", "s2.txt"), Export(t, False))
        Run(t, "AutoAdjuster.exe", "")
        Assert.False(File.Exists(Path.Combine(t, "watch", s1 & ".txt")))
        Assert.Contains("G89*1*10*CA*012345678905", File.ReadAllText(Path.Combine(t, "data", s1, "transmit", "Response.895")))
        ' Nothing changed in s2: DexAdjuster fails, the export stays and no response is left.
        Assert.True(File.Exists(Path.Combine(t, "watch", "s2.txt")))
        Assert.False(File.Exists(Path.Combine(t, "data", "s2", "transmit", "Response.895")))
    End Sub

    ''' <summary>
    ''' The statuses the service dropped, in order, into a listener folder that this process owns on
    ''' the AutoUI channel of the installed programs' data folder.
    ''' </summary>
    Private Shared Function Statuses(ByVal inbox As String) As List(Of String)
        Dim files() As String = Directory.GetFiles(inbox, "*.msg")
        Array.Sort(files, StringComparer.Ordinal)
        Return files.Select(Function(f) File.ReadAllText(f).Split(New Char() {vbLf(0)}, 3)).Where(Function(p) p(0) = ProcMsg.AutoService.ToString) _
            .Select(Function(p) New ProcMsg.AutoSrvMsg(p(2)).Status.Value.ToString).ToList
    End Function

    <Fact>
    Public Sub ServiceAnswersExportAndReportsEachStatus()
        Dim t As String = Install(200)
        Dim lock As String = Path.Combine(t, "svc.lock")
        Dim inbox As String = Path.Combine(t, "data", "StoreDEX.ProcMsg", ProcMsg.AutoUI.ToString, Session.Id & "_" & Process.GetCurrentProcess.Id & "_0")
        Directory.CreateDirectory(inbox)
        Try
            File.WriteAllText(Path.Combine(t, "watch", "s1.txt"), Export(t, True))
            Run(t, "mono-service", String.Format("-l:{0} -d:{1} {1}/AutoAdjusterService.exe", lock, t))
            WaitFor(Function() File.Exists(Path.Combine(t, "data", "s1", "transmit", "Response.895")) AndAlso Not File.Exists(Path.Combine(t, "watch", "s1.txt")), "no response")
            ' A pass without the watched folder is reported, and the service goes on once it is back.
            Directory.Delete(Path.Combine(t, "watch"))
            WaitFor(Function() File.ReadAllText(Path.Combine(t, "AutoAdjusterService.log")).Contains("Failed: "), "no Failed")
            Directory.CreateDirectory(Path.Combine(t, "watch"))
            File.WriteAllText(Path.Combine(t, "watch", "s2.txt"), Export(t, True))
            WaitFor(Function() Not File.Exists(Path.Combine(t, "watch", "s2.txt")), "not processed after the folder came back")
            Term(lock)
            WaitFor(Function() Not File.Exists(lock), "service did not stop")
            WaitFor(Function() Statuses(inbox).Contains("Stoped"), "no Stoped message")
        Finally
            Term(lock)
        End Try
        Dim log As String = File.ReadAllText(Path.Combine(t, "AutoAdjusterService.log"))
        For Each s As String In {"Starting", "Running", "Processing: Processing Adjustments For s1 ...", "Stopping", "Stoped"}
            Assert.Contains("AutoAdjusterService: " & s & vbCrLf, log)
        Next
        Dim got As List(Of String) = Statuses(inbox)
        Assert.Equal({"Starting", "Running", "Processing"}, got.Take(3))
        Assert.Contains("Stopping", got)
    End Sub

    <Fact>
    Public Sub ServiceWithoutFolderReportsDirectoryNotExist()
        Dim t As String = Install(200)
        Directory.Delete(Path.Combine(t, "watch"))
        Dim lock As String = Path.Combine(t, "svc.lock")
        Try
            Run(t, "mono-service", String.Format("-l:{0} -d:{1} {1}/AutoAdjusterService.exe", lock, t))
            WaitFor(Function() File.Exists(Path.Combine(t, "AutoAdjusterService.log")) AndAlso File.ReadAllText(Path.Combine(t, "AutoAdjusterService.log")).Contains("DirectoryNotExist"), "no DirectoryNotExist")
        Finally
            Term(lock)
        End Try
        WaitFor(Function() Not File.Exists(lock), "service did not stop")
    End Sub

    <Fact>
    Public Sub ControllerStartsResetsAndStopsServiceThroughStandIn()
        Dim t As String = Install(200)
        Directory.CreateDirectory(Path.Combine(t, "stubs"))
        File.Copy(Path.Combine(Here, "..", "..", "bin", "stubs", "System.ServiceProcess.dll"), Path.Combine(t, "stubs", "System.ServiceProcess.dll"))
        Directory.CreateDirectory(Path.Combine(t, "tmp"))
        Dim lock As String = Path.Combine(t, "tmp", "AutoAdjusterService.exe.lock")
        Dim log As String = Path.Combine(t, "AutoAdjusterService.log")
        Dim ui As Process = Start(t, "AutoAdjusterServiceController.exe", "", True)
        Try
            WaitFor(Function() Directory.Exists(Path.Combine(t, "data", "StoreDEX.ProcMsg", ProcMsg.AutoUI.ToString)), "controller not listening")
            ' A second copy passes each switch to the running one and ends.
            Run(t, "AutoAdjusterServiceController.exe", "-start", True)
            WaitFor(Function() Up(lock), "not started")
            Dim first As Integer = LockPid(lock)
            ' ResetServices starts the controller from its folder with -reset.
            Run(t, "ResetServices.exe", "", True)
            WaitFor(Function() LockPid(lock) <> first AndAlso Up(lock), "not restarted")
            Run(t, "AutoAdjusterServiceController.exe", "-stop", True)
            WaitFor(Function() Not File.Exists(lock), "not stopped")
            Assert.EndsWith("AutoAdjusterService: Stoped" & vbCrLf, File.ReadAllText(log))
            Assert.False(ui.HasExited)
            Run(t, "AutoAdjusterServiceController.exe", "-k", True)
            Assert.True(ui.WaitForExit(10000), "-k did not end the controller")
        Finally
            If Not ui.HasExited Then ui.Kill()
            Term(lock)
        End Try
    End Sub

    <Fact>
    Public Sub ProcMsgReachesEachLiveListenerInOrderAndDropsDeadOnes()
        ' A listener folder of a process that has ended.
        Dim gone As Process = Process.Start("true")
        gone.WaitForExit()
        Dim dead As String = Path.Combine(DexSettings.Value.DataDir, "StoreDEX.ProcMsg", ProcMsg.AutoUI.ToString, "7_" & gone.Id & "_1")
        Directory.CreateDirectory(dead)
        Dim a As New List(Of String), b As New List(Of String)
        Using la As New ProcMsg(ProcMsg.AutoUI, 7), lb As New ProcMsg(ProcMsg.AutoUI, 7)
            AddHandler la.MsgReceived, Sub(src As Guid, sid As Integer, msg As String) a.Add(src.ToString & " " & sid & " " & msg)
            AddHandler lb.MsgReceived, Sub(src As Guid, sid As Integer, msg As String) b.Add(src.ToString & " " & sid & " " & msg)
            ProcMsg.SendAutoUI("RESET", ProcMsg.AutoUI, 7)
            ProcMsg.SendAutoUI(New ProcMsg.AutoSrvMsg("U"c, AutoStatusType.Stopping, "two" & vbLf & "lines"))
            WaitFor(Function() a.Count = 2 AndAlso b.Count = 2, "not delivered")
        End Using
        Dim want() As String = {ProcMsg.AutoUI.ToString & " 7 RESET", ProcMsg.AutoService.ToString & " " & Session.Id & " U" & vbTab & "6" & vbTab & "two" & vbLf & "lines"}
        Assert.Equal(want, a)
        Assert.Equal(want, b)
        Assert.False(Directory.Exists(dead))
    End Sub

    <Fact>
    Public Sub AutoSrvMsgRoundTripAndLogRecord()
        Dim m As New ProcMsg.AutoSrvMsg(New ProcMsg.AutoSrvMsg("U"c, AutoStatusType.Processing, "Processing Adjustments For s1 ...").ToString)
        Assert.Equal("U"c, m.Type)
        Assert.Equal(AutoStatusType.Working, m.Status.Value)
        Assert.Equal("Processing Adjustments For s1 ...", m.StatusMsg)
        Assert.Equal(ProcMsg.SrvMsg.LogHeaders.Split(CChar(vbTab)).Length, m.GetLogRecord.Split(CChar(vbTab)).Length)
        Assert.EndsWith(vbTab & "U" & vbTab & "Processing" & vbTab & "Processing Adjustments For s1 ...", m.GetLogRecord)
        Assert.False(New ProcMsg.AutoSrvMsg(New ProcMsg.AutoSrvMsg("U"c, Nothing, "").ToString).Status.HasValue)
    End Sub

    <Fact>
    Public Sub StatusNamesOfServiceAndController()
        ' The service logs ToString: its own names.
        Dim service() As AutoStatusType = {AutoStatusType.EXCEPTION, AutoStatusType.Idle, AutoStatusType.DIR_NOT_FOUND, AutoStatusType.MW_OPEN, AutoStatusType.Working, AutoStatusType.Stopping, AutoStatusType.Stopped, AutoStatusType.NOT_INSTALLED}
        Assert.Equal({"Failed", "Starting", "DirectoryNotExist", "Running", "Processing", "Stopping", "Stoped", "NOT_INSTALLED"}, service.Select(Function(s) s.ToString))
        Assert.Equal(AutoStatusType.Stoped, AutoStatusType.Stopped)
        Assert.False([Enum].IsDefined(GetType(AutoStatusType), -2))
    End Sub
End Class
