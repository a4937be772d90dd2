''' <summary>
''' The desktop session this process runs in, and the copies of this program in it.
''' </summary>
Public NotInheritable Class Session
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This process's session id; 0 where the system has none.
    ''' </summary>
    Public Shared ReadOnly Property Id() As Integer
        Get
            Try
                Return Process.GetCurrentProcess.SessionId
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The processes of this program's name in this session, this one included.
    ''' </summary>
    Public Shared Function GetProcessCopies() As Process()
        Dim name As String = Process.GetCurrentProcess.ProcessName
        Dim exe As String = IO.Path.GetFileName(Reflection.Assembly.GetEntryAssembly.Location)
        Dim sid As Integer = Id
        Dim copies As New List(Of Process)
        For Each p As Process In Process.GetProcesses
            Try
                If p.SessionId = sid AndAlso (p.ProcessName = name OrElse RunsAssembly(p.Id, exe)) Then copies.Add(p)
            Catch ex As Exception
                ' The process has ended meanwhile.
            End Try
        Next
        Return copies.ToArray
    End Function

    ''' <summary>
    ''' Under mono other programs' processes carry the runtime's name; the first argument after the
    ''' runtime and its options is the program's file.
    ''' </summary>
    Private Shared Function RunsAssembly(ByVal pid As Integer, ByVal exe As String) As Boolean
        Dim f As String = "/proc/" & pid & "/cmdline"
        If Not IO.File.Exists(f) Then Return False
        Dim args() As String = IO.File.ReadAllText(f).Split(CChar(vbNullChar))
        For i As Integer = 1 To args.Length - 1
            If Not args(i).StartsWith("-") Then Return String.Equals(IO.Path.GetFileName(args(i)), exe, StringComparison.OrdinalIgnoreCase)
        Next
        Return False
    End Function
End Class
