''' <summary>
''' Dated log lines, and the suite's main log StoreDEX.log beside the program.
''' </summary>
Public NotInheritable Class Log
    Private Sub New()
    End Sub

    Private Const MainLogLimit As Long = 1048576
    Private Shared ReadOnly m_lock As New Object

    Friend Shared ReadOnly Property MainLogPath() As String
        Get
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StoreDEX.log")
        End Get
    End Property

    Friend Shared Function Line(ByVal source As String, ByVal kind As Char, ByVal message As String) As String
        Return String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}: {3}", Now, kind, source, message)
    End Function

    ''' <summary>
    ''' Writes one dated line; alsoMain also puts it in the main log.
    ''' </summary>
    Public Shared Sub Write(ByVal writer As IO.TextWriter, ByVal source As String, ByVal kind As Char, ByVal message As String, ByVal alsoMain As Boolean)
        Dim s As String = Line(source, kind, message)
        writer.WriteLine(s)
        If alsoMain Then AppendMain(s)
    End Sub

    Public Shared Sub WriteMainLog(ByVal ex As Exception)
        AppendMain(Line(If(ex.Source, "StoreDEX"), "E"c, ex.ToString))
    End Sub

    Private Shared Sub AppendMain(ByVal s As String)
        SyncLock m_lock
            Try
                IO.File.AppendAllText(MainLogPath, s & vbCrLf)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Past 1 MiB the main log is moved to StoreDEX.old.log, which keeps one earlier log only.
    ''' </summary>
    Public Shared Sub CleanupMainLog()
        SyncLock m_lock
            Try
                Dim f As New IO.FileInfo(MainLogPath)
                If f.Exists AndAlso f.Length > MainLogLimit Then
                    Dim old As String = IO.Path.ChangeExtension(f.FullName, ".old.log")
                    If IO.File.Exists(old) Then IO.File.Delete(old)
                    f.MoveTo(old)
                End If
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
End Class

Public NotInheritable Class DatedLogFile
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A log path in dir whose name carries the day, e.g. AJ20261215.log.
    ''' </summary>
    Public Shared Function AJPathName(ByVal dir As String, ByVal day As Date) As String
        Return IO.Path.Combine(dir, "AJ" & day.ToString("yyyyMMdd") & ".log")
    End Function
End Class

''' <summary>
''' Appends dated lines to a log beside the assembly, named after it.
''' </summary>
Public Class AJLog
    Private ReadOnly m_path As String
    Private ReadOnly m_name As String

    Public Sub New(ByVal asm As Reflection.Assembly)
        m_name = asm.GetName.Name
        m_path = IO.Path.Combine(IO.Path.GetDirectoryName(asm.Location), m_name & ".log")
    End Sub

    Public Sub Write(ByVal msg As String)
        SyncLock Me
            Try
                IO.File.AppendAllText(m_path, Log.Line(m_name, "M"c, msg) & vbCrLf)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
End Class
