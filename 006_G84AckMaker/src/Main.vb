Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows.Forms
Imports StoreDEX

Public Module Main
    Private InFile As StreamReader
    Private OutFile As StreamWriter
    Private LogFile As StreamWriter

    Public Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    <STAThread()> _
    Public Function Main(ByVal args() As String) As Integer

        ' This code suppresses the dialog telling you to check for viruses
        ' when the computer sholud be running a virus checker but is not
        ' The dialog is still displayed after our code runs but it is only
        ' displayed once per execution
        Try
            ' SEM_FAILCRITICALERRORS makes Windows return critical-error failures to the process
            ' instead of showing a message box, so an unattended batch run is not held waiting for
            ' a click.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
            ' I guess older OSes than XP SPx do not support this.
            ' Just ignoring the error will open a dialog box for the user to
            ' click on to make a decision.
        End Try

        '-------------------------------------------------------------------------
        ' Enable Visual Styles
        ' Enables Visual Styles to be used by this application
        ' You cannot change the theme settings for the system during runtime
        ' You must enable it before you create any controls
        ' Systems before Windows 2000 do not contain code to activate
        ' This can be done by the user. This code should run for not problems
        '-------------------------------------------------------------------------
        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
            ' I guess OSes less than XP SP2 do not have this.
            ' This is no problem. It just means that we lose our fancy
            ' Windows XP look but do not have to do anything else.
        End Try

        Try
            ' A missing argument falls back to standard input, so the program can also run as a
            ' pipe; a file that cannot be opened is a failure.
            InFile = New StreamReader(args(0))
        Catch ex As IndexOutOfRangeException
            InFile = New StreamReader(Console.OpenStandardInput)
        Catch ex As Exception
            Return 1
        End Try

        Try
            ' Same fallback as the input: without a second argument the batch goes to standard
            ' output.
            OutFile = New StreamWriter(args(1))
        Catch ex As IndexOutOfRangeException
            OutFile = New StreamWriter(Console.OpenStandardOutput)
        Catch ex As Exception
            Return 1
        End Try

        Try
            ' The log opens in append mode so runs add to one file; without a third argument
            ' logging is off and WriteLog does nothing.
            LogFile = New StreamWriter(args(2), True)
        Catch ex As Exception
            LogFile = Nothing
        End Try

        Try
            If CreateReponse() = True Then
                WriteLog("AckMaker Finished")
                ' The calling batch file reads this exit code: 0 means an output batch was
                ' written, 1 means no transaction qualified (or a file could not be opened).
                Return 0    ' Zero Errorlevel to ensure the batch file continues
            Else
                WriteLog("AckMaker File Skipped")
                Return 1
            End If
        Finally
            ' Each close has its own Try so one failure cannot skip the rest. LogFile may be
            ' Nothing, and InFile and OutFile were already closed in CreateReponse.
            Try
                LogFile.Close()
            Catch ex As Exception

            End Try
            Try
                OutFile.Close()
            Catch ex As Exception

            End Try
            Try
                InFile.Close()
            Catch ex As Exception

            End Try
        End Try

    End Function
    Private Sub WriteLog(ByVal s As String)
        If Not LogFile Is Nothing Then
            Log.Write(LogFile, "G84AdjustAckMaker", "M"c, s, False)
            LogFile.Flush()
        End If
    End Sub


    Private Function CreateReponse() As Boolean

        Dim sHexCode As String
        Dim sData As String
        Dim SeperatedData() As String
        Dim DCFlag As String = String.Empty
        Dim InvoiceNumber As String = String.Empty
        Dim AdjustmentNumber As Integer
        Dim InvoiceDate As String = String.Empty
        Dim TotalInvoices As Integer
        Dim o As Match
        Dim t As StringBuilder
        Dim ValidData As Boolean
        Dim sb As New StringBuilder

        sData = InFile.ReadToEnd()
        InFile.Close()

        sb.Append("DXS*")
        DexSettings.Load()  ' *** Throws Exceptions
        sb.Append(DexSettings.Value.CommID)
        sb.Append("*DX*004010UCS*")
        sb.AppendLine(CStr(0))

        ' Each match is one ST to SE transaction. Singleline lets the match span lines, the lazy
        ' .*? stops at the first following SE, and a transaction whose SE is not preceded by CRLF
        ' is not found.
        o = Regex.Match(sData, "ST.*?\r\nSE", RegexOptions.Compiled Or RegexOptions.Singleline)
        While o.Success
            Dim sTransaction As String
            Dim m As Match

            ValidData = False
            sTransaction = o.ToString

            '
            '  Criteria for use of this G87 response
            '

            ' LS added
            '
            m = Regex.Match(sTransaction, "^G87\*[^\r\n]*", RegexOptions.Multiline)        'G87
            ' A transaction qualifies only if it has both G87 and G84 segments and has no LS, G72,
            ' G23 or G88 segment.
            If _
              m.Success _
            AndAlso _
              Regex.Match(sTransaction, "^LS\*", RegexOptions.Multiline).Success = False _
            AndAlso _
              Regex.Match(sTransaction, "^G72\*", RegexOptions.Multiline).Success = False _
            AndAlso _
              Regex.Match(sTransaction, "^G23\*", RegexOptions.Multiline).Success = False _
            AndAlso _
              Regex.Match(sTransaction, "^G88\*", RegexOptions.Multiline).Success = False _
            AndAlso _
              Regex.Match(sTransaction, "^G84\*", RegexOptions.Multiline).Success = True _
            Then
                Try
                    ' G87 fields 2, 3 and 5 are required, and field 5 must parse as an Integer. If
                    ' either fails, the transaction is skipped without being counted. Field 6, the
                    ' date, is optional.
                    SeperatedData = m.ToString.Split("*"c)
                    DCFlag = SeperatedData(2)
                    InvoiceNumber = SeperatedData(3)
                    AdjustmentNumber = Integer.Parse(SeperatedData(5))
                    Try
                        InvoiceDate = SeperatedData(6)
                    Catch ex As Exception
                        InvoiceDate = String.Empty
                    End Try
                    ValidData = True
                Catch ex As Exception
                    ValidData = False
                End Try
            End If

            '
            ' Parse the ST - SE Transaction to get the G87 Information.
            '
            m = Regex.Match(sTransaction, "^G85\*[^\*\r\n]*", RegexOptions.Multiline)     'G85
            If m.Success Then

                If ValidData Then
                    ' This count becomes the ST and SE control number suffix and the DXE trailer
                    ' count, so it must rise only for acknowledged transactions.
                    TotalInvoices = TotalInvoices + 1   'tally invoices for G97
                    SeperatedData = m.ToString.Split("*"c)
                    ' The control number is "000" followed by the count, so the third
                    ' acknowledgment gets "0003".
                    t = New StringBuilder("ST*895*000")
                    t.Append(TotalInvoices)
                    t.Append(vbCrLf)
                    t.Append("G87*R*")
                    t.Append(DCFlag)
                    t.Append("*")
                    t.Append(InvoiceNumber)
                    t.Append("*")
                    t.Append(SeperatedData(1))
                    t.Append("*")
                    t.Append((AdjustmentNumber + 1).ToString)
                    ' With no date, both the field and its separator are left off.
                    If Not String.IsNullOrEmpty(InvoiceDate) Then
                        t.Append("*")
                        t.Append(InvoiceDate)
                    End If
                    t.Append(vbCrLf)
                    ' Append the G86 Response to the G87 command
                    sHexCode = SecretCode(t.ToString)
                    t.Append("G86*")
                    t.Append(sHexCode)
                    t.Append(vbCrLf)

                    ' Calculate the CRC for the entire G87 Response
                    sHexCode = CRC.Cal(t.ToString).ToString("X4")
                    ' Append it to the error codes
                    t.Append("G85*")
                    t.Append(sHexCode)
                    t.Append(vbCrLf)

                    ' Add the transaction trailor
                    ' Append all of this to the file
                    t.Append("SE*5*000")
                    t.Append(TotalInvoices)
                    sb.AppendLine(t.ToString)
                    WriteLog(String.Format("Invoice {0} Acknowledged", InvoiceNumber))
                End If
            End If

            o = o.NextMatch
        End While

        '
        ' Create the Functional Group Trailer
        '
        If TotalInvoices > 0 Then
            OutFile.Write(sb.ToString)
            OutFile.Write("DXE*")
            ' This group number must match the 0 written after DXS in the header.
            OutFile.Write(0)
            OutFile.Write("*")
            OutFile.WriteLine(TotalInvoices)
            OutFile.Close()
            Return True
        Else
            OutFile.Close()
            Return False
        End If
    End Function

    Public Function SecretCode(ByVal data As String) As String
        Return CRC.GenerateSignature(data, &H1234)
    End Function
End Module
