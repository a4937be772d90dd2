' Controls a Windows service from the desktop session and shows its state through NI's icon and
' text. Main reads the command-line switches and does one of three things: ends the other copies,
' relaunches itself, or decides whether this copy becomes the session's controller or only
' forwards commands over ProcMsg to the copy already running. The controlling instance is created
' in Main and prepared by Init. It then runs a message loop in which ProcMsg messages and menu
' clicks reach the Invoke methods. Each Invoke method moves the call onto the UI thread and then
' runs its Sync counterpart, which works on SC and the status form.
Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Threading
Imports StoreDEX

Public Class Main

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)

        ' Sets how many running copies still let this process take control. With the default of 1,
        ' this copy must be the only one. A "-spawn" launch raises it to 2, because the process
        ' that ran "-r" may still be alive: with that copy plus this one there are 2, and 2 <= 2,
        ' so this copy takes control; a third, older controller would make 3 and this copy only
        ' forwards.
        Dim instances As Integer = 1
        ' Ends every other copy of this program in this session and skips itself. The first failure
        ' stops the loop and is ignored.
        If Array.IndexOf(args, "-k") <> -1 Then
            ' KILL SWITCH
            Try
                For Each p As Process In StoreDEX.Session.GetProcessCopies
                    If Process.GetCurrentProcess.Id <> p.Id Then p.Kill()
                Next
            Catch ex As Exception ' explict silence
            End Try
        ElseIf Array.IndexOf(args, "-r") <> -1 Then
            Try
                ' The "-r" copy starts a fresh copy and returns at once without waiting for it.
                Process.Start(Application.ExecutablePath, "-spawn")
            Catch ex As Exception
                ' explict silence
            End Try
        Else
            If args.Length > 0 AndAlso Array.IndexOf(args, "-spawn") <> -1 Then
                instances += 1
                Try
                    ' Sent before the copy count is checked, so a controller that is already
                    ' running receives POP whether or not this copy later takes over.
                    StoreDEX.ProcMsg.SendAutoUI("POP", StoreDEX.ProcMsg.AutoUI, StoreDEX.Session.Id)
                Catch ex As Exception ' explict silence
                End Try
            End If
            If StoreDEX.Session.GetProcessCopies.Length <= instances Then
                Try
                    ' SEM_FAILCRITICALERRORS tells Windows not to show critical-error message
                    ' boxes and to return the error to the process instead.
                    SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
                Catch ' explict silence
                End Try
                Try
                    Application.EnableVisualStyles()
                Catch ' explict silence
                End Try
                Try
                    ' Init must run before the switches below, because InvokeRestart, InvokeStop
                    ' and InvokeStart rely on the handle and message channel that Init creates.
                    This = New Main : This.Init()
                    If args.Length > 0 Then
                        ' DO ARGS
                        If Array.IndexOf(args, "-reset") <> -1 Then
                            Try
                                ' The switches run in a fixed order: reset, then stop, then start.
                                ' Passing "-stop -start" together therefore stops the service and
                                ' then starts it again.
                                This.InvokeRestart()
                            Catch ' explict silence
                            End Try
                        End If
                        If Array.IndexOf(args, "-stop") <> -1 Then
                            Try
                                This.InvokeStop()
                            Catch ' explict silence
                            End Try
                        End If
                        If Array.IndexOf(args, "-start") <> -1 Then
                            Try
                                This.InvokeStart()
                            Catch ' explict silence
                            End Try
                        End If
                    End If
                    ' Runs with no main form until SyncEnd calls Application.Exit. Settings are
                    ' saved only on that normal return; any exception goes to the main log
                    ' instead.
                    Application.Run()
                    My.Settings.Save()
                Catch ex As Exception
                    StoreDEX.Log.WriteMainLog(ex)
                Finally
                    If This IsNot Nothing Then
                        ' Dispose raises Disposed, so Main_Disposed runs CleanUp before the shared
                        ' reference is cleared.
                        This.Dispose()
                        This = Nothing
                    End If
                End Try
            Else
                ' In this branch another copy already controls the session, so the switches become
                ' messages. The receiver's syncMsgReceived maps them back to the same Invoke
                ' methods.
                If args.Length > 0 Then
                    ' DO ARGS
                    If Array.IndexOf(args, "-reset") <> -1 Then
                        Try
                            StoreDEX.ProcMsg.SendAutoUI("RESET", StoreDEX.ProcMsg.AutoUI, StoreDEX.Session.Id)
                        Catch ' explict silence
                        End Try
                    End If
                    If Array.IndexOf(args, "-stop") <> -1 Then
                        Try
                            StoreDEX.ProcMsg.SendAutoUI("STOP", StoreDEX.ProcMsg.AutoUI, StoreDEX.Session.Id)
                        Catch ' explict silence
                        End Try
                    End If
                    If Array.IndexOf(args, "-start") <> -1 Then
                        Try
                            StoreDEX.ProcMsg.SendAutoUI("START", StoreDEX.ProcMsg.AutoUI, StoreDEX.Session.Id)
                        Catch ' explict silence
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Created in Init and disposed in CleanUp. Declaring it WithEvents is what connects
    ''' m_msg_MsgReceived to it.
    ''' </summary>
    Private WithEvents m_msg As StoreDEX.ProcMsg
    Private stext As String ' last full string
    ''' <summary>
    ''' These delegates are handed to Invoke or BeginInvoke so that the matching Sync method runs on
    ''' the thread that owns the handle.
    ''' </summary>
    Private m_MsgReceivedAction As New System.Action(Of Guid, Integer, String)(AddressOf syncMsgReceived)
    Private m_PathChangedAction As New System.Action(Of String, Integer)(AddressOf SyncPathChanged)
    Private m_GetStatFunc As New System.Func(Of ServiceControllerStatus?)(AddressOf SyncGetStatus)
    Private m_StartAction As New System.Action(AddressOf SyncStart)
    Private m_StopAction As New System.Action(AddressOf SyncStop)
    Private m_EndAction As New System.Action(AddressOf SyncEnd)
    Private m_RestartAction As New System.Action(AddressOf SyncRestart)
    ''' <summary>
    ''' Holds the thread that runs StatusForm.Go. ShowStatus checks it so that only one status
    ''' window thread is alive at a time.
    ''' </summary>
    Private m_StatusThread As Thread
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' the last UI to recieve a pop action
    ''' </summary>
    Private Shared This As Main

    Private Sub SetStatus(ByVal s As AutoStatusType)
        SetStatus(s, String.Empty)
    End Sub

    ''' <summary>
    ''' Chooses an icon and default text for each status. A non-empty msg replaces the text but not
    ''' the icon, so SetStatus(Working, "Copying 3 files") shows the process icon with "Copying 3
    ''' files". A status with no Case leaves the icon as it was and leaves ss empty.
    ''' </summary>
    Private Sub SetStatus(ByVal s As AutoStatusType, ByVal msg As String)
        Dim ss As String = String.Empty
        Select Case s
            Case AutoStatusType.DIR_NOT_FOUND
                NI.Icon = My.Resources.serviceunknown
                ss = "Directory not Found"
            Case AutoStatusType.Idle
                NI.Icon = My.Resources.servicerunning
                ss = "AutoAdjuster is starting."
            Case AutoStatusType.MW_OPEN
                NI.Icon = My.Resources.services
                ss = "AutoAdjuster is waiting for input."
            Case AutoStatusType.Working
                NI.Icon = My.Resources.process
                ss = "AutoAdjuster is processing files."
            Case AutoStatusType.Stopping
                NI.Icon = My.Resources.servicestopped
                ss = "AutoAdjuster is stopping."
            Case AutoStatusType.Stopped
                NI.Icon = My.Resources.servicestopped
                ss = "AutoAdjuster is stopped."
            Case AutoStatusType.EXCEPTION
                NI.Icon = My.Resources.serviceunknown
                ss = "AutoAdjuster has an unknown error."
            Case AutoStatusType.NOT_INSTALLED
                NI.Icon = My.Resources.serviceunknown
                ss = "AutoAdjuster service in not installed."
            Case CType(-2, AutoStatusType)
                NI.Icon = My.Resources.serviceunknown
                ss = "AutoAdjuster service status is unknown."
        End Select
        If String.IsNullOrEmpty(msg) Then
            SetFixedText(ss) : StatusForm.DoUpdate(NI.Icon, ss)
        Else
            SetFixedText(msg) : StatusForm.DoUpdate(NI.Icon, msg)
        End If
    End Sub
    Private Sub SetFixedText(ByVal value As String)
        stext = value
        ' stext keeps the full text for the status window. The tooltip must stay under 64
        ' characters, so a 100-character message becomes its first 60 characters plus "...".
        If value.Length > 63 Then value = value.Substring(0, 60) & "..."
        NI.Text = value
    End Sub

#Region " Service Helpers "
    ''' <summary>
    ''' Shared cache of the install check. Nothing means the check has not run yet.
    ''' </summary>
    Private Shared m_iinst As Boolean? = Nothing
    Private ReadOnly Property IsStopped() As Boolean
        Get
            ' When the status cannot be read, SyncGetStatus returns Nothing and .Value throws. The
            ' exception is caught, so an uninstalled or unreadable service counts as neither
            ' stopped nor running.
            Try : Return SyncGetStatus.Value = ServiceControllerStatus.Stopped : Catch : End Try
            Return False
        End Get
    End Property
    Private ReadOnly Property IsRunning() As Boolean
        Get
            Try : Return SyncGetStatus.Value = ServiceControllerStatus.Running : Catch : End Try
            Return False
        End Get
    End Property
    Private ReadOnly Property IsInstalled() As Boolean
        Get
            ' Only a True result is kept. Unset or False scans the service list again on every
            ' read, so an install is noticed on the next read, while an uninstall is seen only
            ' after LoadAllStatus clears the cache.
            If Not m_iinst.HasValue OrElse Not m_iinst.Value Then
                m_iinst = False
                Dim svc As ServiceController
                For Each svc In ServiceController.GetServices
                    If svc.ServiceName = SC.ServiceName Then m_iinst = True
                Next
            End If
            Return m_iinst.Value
        End Get
    End Property
#End Region

#Region " Init Code "
    Public Sub Init()
        ' The form is never shown, so its handle is created here. Without it, Invoke and
        ' BeginInvoke from other threads would have no window to run on.
        Me.CreateHandle()
        AddHandler StatusForm.PathChanged, AddressOf InvokePathChanged
        SC.MachineName = Environment.MachineName
        ' The channel is keyed by the UI identifier and the session id. syncMsgReceived uses the
        ' same pair to accept commands only from copies in this session.
        m_msg = New ProcMsg(ProcMsg.AutoUI, Session.Id)
        UpdateAll()
    End Sub

    Public Sub CleanUp()
        If m_msg IsNot Nothing Then m_msg.Dispose()
        RemoveHandler StatusForm.PathChanged, AddressOf InvokePathChanged
    End Sub

    Private Sub UpdateAll()
        LoadAllStatus()
        NI.Visible = True
    End Sub

    ''' <summary>
    ''' Clears the cached install flag so the service list is scanned again. A running service is
    ''' first shown as unknown (-2) and is sent custom command 149; the text stays unknown until a
    ''' "U" message from the service sets a status.
    ''' </summary>
    Public Sub LoadAllStatus()
        m_iinst = Nothing
        If IsInstalled Then
            SetStatus(StoreDEX.AutoStatusType.Stopped)
            If IsRunning Then
                SetStatus(CType(-2, StoreDEX.AutoStatusType))
                SC.ExecuteCommand(149)
            End If
        Else
            SetStatus(StoreDEX.AutoStatusType.NOT_INSTALLED)
        End If
    End Sub

#End Region

#Region " Global Variables "
    Private Sub m_msg_MsgReceived(ByVal Src As System.Guid, ByVal sid As Integer, ByVal msg As String) Handles m_msg.MsgReceived
        ' The event can be raised off the UI thread. BeginInvoke queues the handling without
        ' blocking the raising thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(m_MsgReceivedAction, Src, sid, msg)
        Else
            syncMsgReceived(Src, sid, msg)
        End If
    End Sub

    ''' <summary>
    ''' Appends to msg.log beside the executable. The header is written only when the file does not
    ''' yet exist, and any I/O error is swallowed.
    ''' </summary>
    Private Sub WriteMsgLog(ByVal ms As ProcMsg.AutoSrvMsg)
        Dim lp As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "msg.log")
        Try
            If Not IO.File.Exists(lp) Then IO.File.WriteAllText(lp, ProcMsg.SrvMsg.LogHeaders)
            IO.File.AppendAllText(lp, vbNewLine & ms.GetLogRecord)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Appends a raw line to the same log without writing a header, even when the file is new.
    ''' </summary>
    Private Sub WriteMsgLog(ByVal s As String)
        Dim lp As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "msg.log")
        Try
            IO.File.AppendAllText(lp, vbNewLine & s)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub syncMsgReceived(ByVal Src As System.Guid, ByVal sid As Integer, ByVal msg As String)
        ' Only type "U" messages from the service that carry a status are acted on. Messages from
        ' other UIs count only when they come from this session, and any other source is ignored.
        If StoreDEX.ProcMsg.AutoService.Equals(Src) Then
            Dim ms As New ProcMsg.AutoSrvMsg(msg)
            Select Case ms.Type
                Case "U"c
                    If ms.Status.HasValue Then SetStatus(ms.Status.Value, ms.StatusMsg)
            End Select
        ElseIf StoreDEX.ProcMsg.AutoUI.Equals(Src) AndAlso Session.Id.Equals(sid) Then
            Select Case msg
                ' With ShowIcon set, POP reloads the status and makes the icon visible; otherwise
                ' it opens the status window.
                Case "POP" : If DexSettings.Value.ShowIcon Then UpdateAll() Else InvokeShowStatus()
                Case "RESET" : InvokeRestart()
                Case "STOP" : InvokeStop()
                Case "START" : InvokeStart()
            End Select
        End If
    End Sub
#End Region

    Private Sub Main_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        CleanUp()
    End Sub

#Region " Sync/Invoke Methods "
#Region " Path Changed "
    Private Sub SyncPathChanged(path As String, delay As Integer)
        ' Folder access is set and checked for the account the service runs as. The service is
        ' restarted only if it is running at that moment.
        DirectoryHelper.SetFolderAccess(path)
        DirectoryHelper.CheckServiceDirectoryAccess(path, GetServiceStartupName)
        If IsRunning Then SyncRestart()
    End Sub
    Private Sub InvokePathChanged(path As String, delay As Integer)
        If InvokeRequired Then
            ' Invoke blocks here, so the raising thread waits until the access changes and any
            ' restart have finished.
            Me.Invoke(m_PathChangedAction, New Object() {path, delay})
        Else
            SyncPathChanged(path, delay)
        End If
    End Sub
#End Region
#Region " GetServiceStartupName "
    Private Function GetServiceStartupName() As String
        ' This account is the fallback when the WMI lookup of the service's StartName fails.
        Dim su As String = "NT AUTHORITY\LocalService"
        Try
            Using s As New System.Management.ManagementObject(String.Format("Win32_Service.Name='{0}'", SC.ServiceName))
                s.Get()
                su = CStr(s("StartName"))
                Return su
            End Using
        Catch ex As Exception
        End Try
        Return su
    End Function

#End Region

#Region " GetStatus "

    ''' <summary>
    ''' Refreshes before reading, so the status is current rather than cached. Returns Nothing when
    ''' the service is not installed or the query throws, and each caller decides what Nothing
    ''' means.
    ''' </summary>
    Private Function SyncGetStatus() As ServiceControllerStatus?
        If Me.IsInstalled Then
            Try
                SC.Refresh()
                Return SC.Status
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    Private Function InvokeGetStatus() As ServiceControllerStatus?
        If InvokeRequired Then
            Return DirectCast(Invoke(m_GetStatFunc), ServiceControllerStatus?)
        Else
            Return SyncGetStatus()
        End If
    End Function
#End Region

#Region " Start "
    ''' <summary>
    ''' Invoke blocks the calling thread until the start request has been issued.
    ''' </summary>
    Public Sub InvokeStart()
        If InvokeRequired Then
            Invoke(m_StartAction)
        Else
            SyncStart()
        End If
    End Sub

    Private Sub SyncStart()
        NI.Visible = True
        If IsInstalled Then
            Try
                ' A failure to start, such as the service already running, is logged and not shown
                ' to the user.
                SC.Start()
            Catch ex As Exception
                StoreDEX.Log.WriteMainLog(ex)
            End Try
        End If
    End Sub
#End Region

#Region " Stop "
    Public Sub InvokeStop()
        If InvokeRequired Then
            Invoke(m_StopAction)
        Else
            SyncStop()
        End If
    End Sub

    Private Sub SyncStop()
        If IsInstalled Then
            Try
                SC.Stop()
            Catch ex As Exception
                StoreDEX.Log.WriteMainLog(ex)
            End Try
        End If
    End Sub
#End Region

#Region " End "
    Public Sub InvokeEnd()
        If InvokeRequired Then
            Invoke(m_EndAction)
        Else
            SyncEnd()
        End If
    End Sub

    Private Sub SyncEnd()
        Application.Exit()
    End Sub
#End Region

#Region " Restart "
    Public Sub InvokeRestart()
        If InvokeRequired Then
            ' Unlike start and stop, this uses BeginInvoke, so a caller on another thread returns
            ' before the restart runs.
            BeginInvoke(m_RestartAction)
        Else
            SyncRestart()
        End If
    End Sub

    ''' <summary>
    ''' If Stop throws, the method returns without starting. A service that is not running, whether
    ''' stopped or of unknown status, goes straight to Start.
    ''' </summary>
    Private Sub SyncRestart()
        NI.Visible = True
        If IsInstalled Then
            If IsRunning Then
                Try
                    SC.Stop()
                Catch ex As Exception
                    Exit Sub
                End Try
                ' Polls about every 10 ms and pumps messages so the tray stays responsive until
                ' the service reports Stopped, or its status can no longer be read (Nothing). One
                ' status query per poll.
                Do Until SyncGetStatus.GetValueOrDefault(ServiceControllerStatus.Stopped) = ServiceControllerStatus.Stopped
                    Application.DoEvents() : Application.DoEvents()
                    Thread.Sleep(10)
                    Application.DoEvents()
                Loop
            End If
            Try
                SC.Start()
            Catch ex As Exception
                StoreDEX.Log.WriteMainLog(ex)
            End Try
        End If
    End Sub
#End Region

#Region " ShowStatus "
    Public Sub InvokeShowStatus()
        If InvokeRequired Then
            Invoke(New System.Action(AddressOf ShowStatus))
        Else
            ShowStatus()
        End If
    End Sub
    Private Sub ShowStatus()
        ' A second request while the window's thread is still alive is ignored.
        If m_StatusThread IsNot Nothing AndAlso _
            m_StatusThread.IsAlive Then Exit Sub
        ' FOR JUST MEMORY SAKE
        StatusForm.DoUpdate(NI.Icon, stext)
        ' WinForms windows need a single-threaded apartment, so the status form runs on its own
        ' STA thread, apart from the hidden form's loop.
        m_StatusThread = New System.Threading.Thread(AddressOf StatusForm.Go)
        m_StatusThread.SetApartmentState(Threading.ApartmentState.STA)
        m_StatusThread.Start()
    End Sub
#End Region
#End Region

#Region " GUI "

    Private Sub MuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuClose.Click
        InvokeEnd()
    End Sub

    Private Sub MuReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuReset.Click
        InvokeRestart()
    End Sub

    Private Sub MuStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuStart.Click
        InvokeStart()
    End Sub

    Private Sub MuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuStop.Click
        InvokeStop()
    End Sub

    ''' <summary>
    ''' The status is queried again each time the menu opens. Stop and Reset need Running, and Start
    ''' needs Stopped, so a pending or unknown state such as StartPending disables all three.
    ''' </summary>
    Private Sub CMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMenu.Opening
        Dim si As Boolean = IsInstalled
        Dim sr As Boolean = IsRunning AndAlso si
        Dim ss As Boolean = IsStopped AndAlso si
        MuStop.Enabled = sr
        MuStart.Enabled = ss
        MuReset.Enabled = sr
    End Sub

    Private Sub NI_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI.DoubleClick
        InvokeShowStatus()
    End Sub

    Private Sub MuShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuShow.Click
        InvokeShowStatus()
    End Sub

#End Region

    ''' <summary>
    ''' These values are the Win32 error-mode flags. Only SEM_FAILCRITICALERRORS is used.
    ''' </summary>
    Private Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    ''' <summary>
    ''' Returns the previous error mode, which Main discards.
    ''' </summary>
    Private Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

End Class
