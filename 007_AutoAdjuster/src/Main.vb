''' <summary>
''' Polls a folder named in AutoAdjuster.ini for .xml and .txt files and runs DexAdjuster.exe, from
''' the startup folder, on each one. The input file is deleted only when the adjuster exits with
''' code 0. Main reads the ini first and, only if it could be read, alternates ExportFiles and Delay
''' until Repeat turns false. The tray icon gets Quit as its delegate, and Quit only sets the qt
''' flag, which Delay checks every 10 ms and Repeat checks after each pass. ExportFile sets the
''' per-file path fields before RunAdjuster reads them.
''' </summary>
Public Class Main
    Private Shared [this] As Main
    Private Shared ni As UIIcon
    Private filepath As String = String.Empty
    Private filedelay As Integer = 5000
    Private dorepeat As Boolean = True
    Private qt As Boolean = False
    Private session As String
    Private infile As String
    Private outfile As String
    Private logfile As String
    Private result As String = String.Empty


    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    Public Enum ErrorModes As UInteger
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    ''' <summary>
    ''' Shows the tray icon, then hands the watched folder's exports to the adjuster and waits,
    ''' while Repeat. An unreadable ini file ends it at once.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Try
            ' Asks Windows to send critical errors, such as an unready drive, to the process
            ' instead of showing a message box; a failure here is ignored.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try
        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
        End Try
        [this] = New Main
        ni = New UIIcon(AddressOf [this].Quit)
        Try
            ni.ShowIcon()
            ' If the ini can't be read the loop never runs, and Finally still hides the icon.
            If [this].ReadIni() Then
                Do
                    [this].ExportFiles()
                    [this].Delay()
                Loop While [this].Repeat
            End If
        Catch ex As Exception
            ' Any exception, such as GetFiles on an empty or missing folder path, is logged and
            ' ends the whole loop, so no later pass runs.
            StoreDEX.Log.WriteMainLog(ex)
        Finally
            ni.HideIcon()
        End Try
    End Sub

    Public ReadOnly Property Repeat() As Boolean
        Get
            ' False after a negative delay in the ini, which means a single pass, or after Quit.
            If dorepeat = False Then
                Return False
            ElseIf qt = True Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Private Function ReadIni() As Boolean
        Dim aryIni() As String = Nothing
        Try
            ' The whole file is trimmed and split on CRLF: line one is the folder and line two is
            ' the delay in milliseconds. Missing or non-numeric lines fall back to the defaults
            ' below.
            aryIni = Split(IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "AutoAdjuster.ini")).Trim, vbCrLf)
        Catch ex As Exception
            Return False
        End Try

        Try
            filepath = aryIni(0)
        Catch ex As Exception
            filepath = String.Empty
        End Try

        Try
            filedelay = CInt(aryIni(1))
        Catch ex As Exception
            filedelay = 5000
        End Try
        ' Example: 0 or a bad number gives 5000 and repeats; -1 gives a 5000 ms delay but only one
        ' pass.
        If filedelay = 0 Then filedelay = 5000
        If filedelay < 0 Then
            filedelay = 5000
            dorepeat = False
        Else
            dorepeat = True
        End If
        Return True
    End Function
    Private Sub ExportFiles()
        Dim myfile As String
        For Each myfile In IO.Directory.GetFiles(filepath, "*.xml")
            ExportFile(myfile)
        Next
        For Each myfile In IO.Directory.GetFiles(filepath, "*.txt")
            ExportFile(myfile)
        Next
    End Sub
    Public Sub Delay()
        ' The wait is cut into 10 ms sleeps: 5000 ms gives 500, and the loop from 0 to 500 sleeps
        ' 501 times, about 5 s. DoEvents lets the tray menu's clicks run in between.
        Dim spl As Integer = filedelay \ 10
        If spl < 1 Then spl = 1
        Dim spi As Integer
        For spi = 0 To spl
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If qt = True Then Return
        Next
    End Sub
    Private Sub ExportFile(ByVal file As String)
        Dim sFilename As String = IO.Path.GetFileNameWithoutExtension(file)
        If ni IsNot Nothing Then ni.IconText = String.Format("Processing Adjustments For {0} ...", sFilename)
        ' Each file waits one full delay first; a Quit during it ends the wait, but the file is
        ' still processed.
        Delay()
        infile = file
        StoreDEX.DexSettings.Load()
        session = IO.Path.Combine(StoreDEX.DexSettings.Value.DataDir, sFilename)
        outfile = IO.Path.Combine(IO.Path.Combine(session, "transmit"), "Response.895")
        ' transmit is created only when the session folder already exists.
        If IO.Directory.Exists(session) Then IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(outfile))
        If StoreDEX.DexSettings.Value.Debug Then
            logfile = StoreDEX.DatedLogFile.AJPathName(StoreDEX.DexSettings.Value.DataDir, Now)
        Else
            ' Outside debug mode the same Temp.log is deleted before each run so each run starts a
            ' new log; a failed delete is ignored.
            logfile = IO.Path.Combine(StoreDEX.DexSettings.Value.DataDir, "Temp.log")
            Try
                IO.File.Delete(logfile)
            Catch ex As Exception

            End Try
        End If
        ' After a failed run the input stays in the folder, so the next pass tries it again.
        If RunAdjuster() = True Then
            IO.File.Delete(infile)
        End If
        If ni IsNot Nothing Then ni.IconText = "Waiting for Input..."
    End Sub

    Private Function RunAdjuster() As Boolean
        Dim app As Process
        Dim param As New System.Text.StringBuilder()
        ' The arguments are the session, input, output and log paths, each in double quotes so a
        ' path with spaces stays one argument.
        param.Append(""""c)
        param.Append(session)
        param.Append(""""c)
        param.Append(" "c)
        param.Append(""""c)
        param.Append(infile)
        param.Append(""""c)
        param.Append(" "c)
        param.Append(""""c)
        param.Append(outfile)
        param.Append(""""c)
        param.Append(" "c)
        param.Append(""""c)
        param.Append(logfile)
        param.Append(""""c)

        app = Process.Start(IO.Path.Combine(Application.StartupPath, "DexAdjuster.exe"), param.ToString)
        Using app
            ' Blocks until the adjuster ends. A nonzero exit code deletes any response file and
            ' reports failure.
            app.WaitForExit()
            If app.ExitCode <> 0 Then
                Try
                    IO.File.Delete(outfile)
                Catch ex As Exception

                End Try
                Return False
            Else
                Return True
            End If
        End Using
    End Function

    Public Sub Quit()
        ' Sets the flag only, so an adjuster run already started still finishes.
        qt = True
    End Sub

   
End Class
