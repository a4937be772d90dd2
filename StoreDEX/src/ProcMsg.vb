''' <summary>
''' Messages between processes of this machine. Each listener owns a folder under the data folder,
''' StoreDEX.ProcMsg\channel\sid_pid_n, that senders drop message files into; the listener reads
''' and deletes them in the order they were written. Not the temp folder: that is per user, and
''' the service and the controller run as different users.
''' </summary>
Public Class ProcMsg
    Implements IDisposable

    Public Shared ReadOnly AutoUI As New Guid("1ca60ab2-4684-4948-966a-b8efccef6528")
    Public Shared ReadOnly AutoService As New Guid("539c4303-42ba-4220-b10f-b829cc78c8e7")

    Private Shared m_count As Integer
    Private ReadOnly m_dir As String
    Private ReadOnly m_thread As Threading.Thread
    Private m_stop As Boolean

    ''' <summary>
    ''' Raised on the listener's own thread.
    ''' </summary>
    Public Event MsgReceived(ByVal Src As Guid, ByVal sid As Integer, ByVal msg As String)

    ''' <summary>
    ''' Listens on channel for this session sid.
    ''' </summary>
    Public Sub New(ByVal channel As Guid, ByVal sid As Integer)
        m_dir = IO.Path.Combine(ChannelDir(channel), String.Format("{0}_{1}_{2}", sid, Process.GetCurrentProcess.Id, Threading.Interlocked.Increment(m_count)))
        IO.Directory.CreateDirectory(m_dir)
        m_thread = New Threading.Thread(AddressOf Listen)
        m_thread.IsBackground = True
        m_thread.Start()
    End Sub

    Private Shared Function ChannelDir(ByVal channel As Guid) As String
        Return IO.Path.Combine(IO.Path.Combine(DexSettings.Value.DataDir, "StoreDEX.ProcMsg"), channel.ToString)
    End Function

    Private Sub Listen()
        Do Until m_stop
            Try
                Dim files() As String = IO.Directory.GetFiles(m_dir, "*.msg")
                Array.Sort(files, StringComparer.Ordinal)
                For Each f As String In files
                    ' Source, session id and message, one to a line; the message may hold more lines.
                    Dim part() As String = IO.File.ReadAllText(f).Split(New Char() {vbLf(0)}, 3)
                    IO.File.Delete(f)
                    RaiseEvent MsgReceived(New Guid(part(0)), CInt(part(1)), part(2))
                Next
            Catch ex As Exception
                Log.WriteMainLog(ex)
            End Try
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' Sends msg to every live listener of the AutoUI channel, in any process.
    ''' </summary>
    Public Shared Sub SendAutoUI(ByVal msg As String, ByVal src As Guid, ByVal sid As Integer)
        Dim cd As String = ChannelDir(AutoUI)
        If Not IO.Directory.Exists(cd) Then Return
        Dim pid As Integer = Process.GetCurrentProcess.Id
        For Each d As String In IO.Directory.GetDirectories(cd)
            Try
                If IsAlive(d) Then
                    ' Written under another name first, so the listener never reads half a message.
                    Dim name As String = IO.Path.Combine(d, String.Format("{0:D19}_{1}_{2}", Date.UtcNow.Ticks, pid, Threading.Interlocked.Increment(m_count)))
                    IO.File.WriteAllText(name & ".tmp", src.ToString & vbLf & sid & vbLf & msg)
                    IO.File.Move(name & ".tmp", name & ".msg")
                Else
                    IO.Directory.Delete(d, True)
                End If
            Catch ex As Exception
                ' The listener went away meanwhile.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends a service message to the AutoUI listeners, from AutoService.
    ''' </summary>
    Public Shared Sub SendAutoUI(ByVal msg As AutoSrvMsg)
        SendAutoUI(msg.ToString, AutoService, Session.Id)
    End Sub

    ''' <summary>
    ''' A listener folder is live while the process named in it runs.
    ''' </summary>
    Private Shared Function IsAlive(ByVal dir As String) As Boolean
        Try
            Return Not Process.GetProcessById(CInt(IO.Path.GetFileName(dir).Split("_"c)(1))).HasExited
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_stop = True
        m_thread.Join()
        Try
            IO.Directory.Delete(m_dir, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A message of a service: a type letter.
    ''' </summary>
    Public Class SrvMsg
        Private ReadOnly m_type As Char
        Private ReadOnly m_time As Date = Now

        ''' <summary>
        ''' The header row of the message log; GetLogRecord gives the rows under it.
        ''' </summary>
        Public Shared ReadOnly Property LogHeaders() As String
            Get
                Return "Time" & vbTab & "Type" & vbTab & "Status" & vbTab & "Message"
            End Get
        End Property

        Public Sub New(ByVal type As Char)
            m_type = type
        End Sub

        Public ReadOnly Property Type() As Char
            Get
                Return m_type
            End Get
        End Property

        Public Overridable Function GetLogRecord() As String
            Return m_time.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & m_type
        End Function
    End Class

    ''' <summary>
    ''' A message of the AutoAdjuster service: type (U: status update), status and its message.
    ''' </summary>
    Public Class AutoSrvMsg
        Inherits SrvMsg

        Private ReadOnly m_status As AutoStatusType?
        Private ReadOnly m_msg As String

        Public Sub New(ByVal type As Char, ByVal status As AutoStatusType?, ByVal msg As String)
            MyBase.New(type)
            m_status = status
            m_msg = msg
        End Sub

        ''' <summary>
        ''' Reads what ToString wrote; a status that is not a number is Nothing.
        ''' </summary>
        Public Sub New(ByVal text As String)
            Me.New(text(0), Nothing, String.Empty)
            Dim part() As String = text.Split(New Char() {vbTab(0)}, 3)
            Dim s As Integer
            If Integer.TryParse(part(1), s) Then m_status = CType(s, AutoStatusType)
            m_msg = part(2)
        End Sub

        Public ReadOnly Property Status() As AutoStatusType?
            Get
                Return m_status
            End Get
        End Property

        Public ReadOnly Property StatusMsg() As String
            Get
                Return m_msg
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Type & vbTab & If(m_status.HasValue, CInt(m_status.Value).ToString, String.Empty) & vbTab & m_msg
        End Function

        Public Overrides Function GetLogRecord() As String
            Return MyBase.GetLogRecord & vbTab & If(m_status.HasValue, m_status.Value.ToString, String.Empty) & vbTab & m_msg
        End Function
    End Class
End Class
