' Command-line entry point that reads an input document and writes an adjustment to an output
' stream, using a session built from the record-file argument. Main opens the input, output and
' optional log streams into one shared instance and then runs CreateAdj. CreateAdj archives the
' raw input before handing it to the session. The process exit code reports the outcome: 0 on
' success, 1 on failure or an unopenable file, and 2 when no arguments are given.
Imports StoreDEX.SimpleDex
Imports System.IO
Imports System.Windows.Forms
Imports StoreDEX

Public Class Main

    Dim recordfiles As String
    Dim InFile As StreamReader
    Dim OutFile As StreamWriter
    Dim LogFile As StreamWriter

    Dim result As String = String.Empty

#Region "Windows API"

    ''' <summary>
    ''' Suppressing critical-error dialogs makes the system return errors to the process, so an
    ''' unattended run does not stop at a message box.
    ''' </summary>
    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    Public Enum ErrorModes As UInteger
        SYSTEM_DEFAULT = 0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

#End Region

    ''' <summary>
    ''' Flushing after every entry keeps the log complete even if the process ends abruptly. Calls
    ''' made before a log stream is assigned are silently dropped.
    ''' </summary>
    Private Shared Sub WriteLog(ByVal s As String)
        If Not this.LogFile Is Nothing Then
            Log.Write(this.LogFile, "DexAdjuster", "M"c, s, False)
            this.LogFile.Flush()
        End If
    End Sub

    ''' <summary>
    ''' Holds the single instance so the shared WriteLog can reach its log stream and can be passed
    ''' as a delegate.
    ''' </summary>
    Private Shared this As Main

    <STAThread()> _
    Public Shared Function Main(ByVal args() As String) As Integer
        Try
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try
        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
        End Try
        this = New Main
        Try
            this.recordfiles = args(0)
        Catch
            Return 2
        End Try
        ' A missing second or third argument raises IndexOutOfRangeException, which falls back to
        ' standard input or output. Any other open failure ends the run with code 1.
        Try
            this.InFile = New StreamReader(args(1))
        Catch ex As IndexOutOfRangeException
            this.InFile = New StreamReader(Console.OpenStandardInput)
        Catch
            Return 1
        End Try
        Try
            this.OutFile = New StreamWriter(args(2))
        Catch ex As IndexOutOfRangeException
            this.OutFile = New StreamWriter(Console.OpenStandardOutput)
        Catch
            Return 1
        End Try
        ' The log is optional and opened for appending, so any failure just leaves it as Nothing.
        Try
            this.LogFile = New StreamWriter(args(3), True)
        Catch
            this.LogFile = Nothing
        End Try
        Try
            If this.CreateAdj Then
                WriteLog("DexAdjuster Finished " & this.result)
                Return 0
            End If
            WriteLog("DexAdjuster Failed " & this.result)
            Return 1
        Finally
            ' Each close is wrapped separately so that a stream that is already closed, or is
            ' Nothing, does not stop the remaining closes.
            Try
                this.InFile.Close()
            Catch ex As Exception
            End Try
            Try
                this.OutFile.Close()
            Catch ex As Exception
            End Try
            Try
                this.LogFile.Close()
            Catch ex As Exception
            End Try
        End Try
    End Function

    Private Sub ArchiveFile(ByVal filetext As String)
        Dim archivedir As String = Path.Combine(DexSettings.Value.DataDir, "adjuster_archive")
        Try
            If Not Directory.Exists(archivedir) Then Directory.CreateDirectory(archivedir)
        Catch ex As Exception
        End Try
        ' Names are fixed-width digit timestamps, so two archives made in the same second
        ' overwrite each other.
        Dim archivename As String = Path.Combine(archivedir, Now.ToString("yyMMddHHmmss"))
        If filetext.TrimStart.ToLower.StartsWith("<?xml") Then
            archivename &= ".xml"
        Else
            archivename &= ".txt"
        End If
        Try
            File.WriteAllText(archivename, filetext)
            File.SetAttributes(archivename, File.GetAttributes(archivename) Or FileAttributes.Archive)
        Catch ex As Exception
        End Try
        ' The cutoff uses the same fixed-width format, so a plain string comparison against each
        ' file name orders files by time. Files older than AdjArchiveDays are deleted.
        Dim dtstring As String = Now.AddDays(-DexSettings.Value.AdjArchiveDays).ToString("yyMMddHHmmss")
        For Each fn As String In Directory.GetFiles(archivedir)
            If dtstring > Path.GetFileNameWithoutExtension(fn) Then
                Try
                    File.Delete(fn)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    Public Function CreateAdj() As Boolean
        Dim ds As DexSession
        ds = New DexSession(recordfiles)
        ' The input is not read or archived when the session holds no records.
        If ds.RecordCount <= 0 Then
            result = "No Adjustable Invoices Found"
            Return False
        End If
        Dim ifContents As String = InFile.ReadToEnd
        Try
            InFile.Close()
        Catch ex As Exception
        End Try
        ' The input is archived even when it is empty, before the empty check below.
        ArchiveFile(ifContents)
        If ifContents.Length > 0 Then
            Return ds.CreateDexAdjustment(ifContents, OutFile, result, AddressOf WriteLog)
        Else
            WriteLog("Input File Empty")
            Return False
        End If
    End Function
End Class
