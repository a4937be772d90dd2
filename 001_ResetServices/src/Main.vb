' Starts two companion executables from the startup folder with "-reset", skipping any that are
' missing; error-mode and visual-style setup run first, and a failure in any step is ignored.
Imports System.Windows.Forms

Public Class Main

    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    Public Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    <STAThread()> _
    Public Shared Function Main(ByVal args() As String) As Integer

        Try
            ' Keeps Windows from showing critical-error dialogs for this process.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try

        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
        End Try

        ' Main has no Return, so it always yields 0.
        ResetService(IO.Path.Combine(Application.StartupPath, "AutoAdjusterServiceController.exe"))
        ResetService(IO.Path.Combine(Application.StartupPath, "StoreDEX.exe"))

    End Function

    Public Shared Sub ResetService(ByVal path As String)
        If IO.File.Exists(path) Then
            Try
                ' Not waited on, so the started program keeps running on its own.
                Process.Start(path, "-reset")
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
