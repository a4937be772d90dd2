#Region "Imports"

Imports StoreDEX
Imports System.Runtime.InteropServices

#End Region

Public Class Main

#Region "Public Enums"

    Public Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

#End Region

#Region "DllImport"

    Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

#End Region

#Region "Main"

    Public Shared Function Main(ByVal args As String()) As Integer

        Dim Master As New Main

        Try
            ' Suppresses critical-error dialogs so an unattended run fails instead of waiting on a
            ' message box.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
            ' No function 
        End Try

        Try
            System.Windows.Forms.Application.EnableVisualStyles()
        Catch ex As Exception

        End Try

        ' Setup the input stream
        Try
            ' If we have a file name on the command line, use it
            Infile = New System.IO.StreamReader(args(0))
        Catch ex As IndexOutOfRangeException
            ' If we have no filename on the command line, use stdin
            Infile = New System.IO.StreamReader(Console.OpenStandardInput)
        Catch ex As Exception
            ' A named file that cannot be read fails the check like a bad record.
            Return 1
        End Try

        ' The exit code is the count of records failing their checksum, so zero means every record
        ' passed.
        Return Master.CountCRCErrors

    End Function

#End Region

#Region "Private Data"

    ''' <summary>
    ''' Shared so the Shared Main can set it before the instance method reads it.
    ''' </summary>
    Private Shared Infile As System.IO.StreamReader

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' The whole input is read into memory first. Records with other error codes are not counted.
    ''' </summary>
    Private Function CountCRCErrors() As Integer
        Dim Count As Integer = 0
        ' For each record in the dex file,
        For Each Record As SimpleDex.BaseDexRecord In SimpleDex.BaseDexRecord.CreateDexRecords(Infile.ReadToEnd())

            ' If the error code = 9, count it
            If Record.ErrorCode = SimpleDex.BaseDexRecord.ErrorCodeType.CRCError Then
                Count += 1
            End If
        Next

        Return Count
    End Function

#End Region

End Class
