Option Strict On
Option Explicit On

Imports System.Text
Imports StoreDEX

''' <summary>
''' Reads the input path given on the command line as DEX data and writes each invoice record
''' (Dex894Record) as fixed-width text lines. Each invoice gets a header line starting with 1, one
''' detail line starting with 2 per G83 line, and a footer line starting with 3. Results go to a
''' log. The shared instance held in this carries the streams, so Main must assign it before any
''' WriteLog call.
''' </summary>
Public Class Main

    ''' <summary>
    ''' Bit flags passed to the kernel32 SetErrorMode call below; members can be combined with Or.
    ''' </summary>
    Public Enum ErrorModes As UInteger
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum
    ''' <summary>
    ''' Passed unchanged to CreateDexRecords; it is also quoted in the log if parsing fails.
    ''' </summary>
    Private InFiles As String
    ''' <summary>
    ''' Either the file named by the second argument or standard output; it receives every export
    ''' line.
    ''' </summary>
    Private OutFile As IO.StreamWriter
    ''' <summary>
    ''' Nothing when the third argument is missing or cannot be opened; WriteLog skips logging in
    ''' that case.
    ''' </summary>
    Private LogFile As IO.StreamWriter


    <STAThread()> _
    Shared Function Main(ByVal args As String()) As Integer
        Try
            ' Failures of the native call or visual styles are ignored so that the export still
            ' runs.
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try
        Try
            System.Windows.Forms.Application.EnableVisualStyles()
        Catch ex As Exception
        End Try

        ' WriteLog reads this.LogFile, so this assignment must come before any logging.
        this = New Main()
        Try
            ' An empty args array throws here and returns 2 before any stream is opened.
            this.InFiles = args(0)
        Catch
            Return 2
        End Try
        Try
            ' Only a missing second argument falls back to standard output; any other open failure
            ' returns 1.
            this.OutFile = New IO.StreamWriter(args(1))
        Catch ex As IndexOutOfRangeException
            this.OutFile = New IO.StreamWriter(Console.OpenStandardOutput)
        Catch
            Return 1
        End Try
        Try
            ' Opened in append mode, so successive runs add to the same log.
            this.LogFile = New IO.StreamWriter(args(2), True)
        Catch
            this.LogFile = Nothing
        End Try

        Try
            ' The Finally block closes both streams even if ParseFiles throws. Each Close has its
            ' own guard, so a Nothing LogFile cannot stop OutFile from closing.
            If this.ParseFiles = True Then
                WriteLog("ZENVODOR Export Finished")
                Return 0
            Else
                WriteLog("ZENVODOR Export  Failed")
                Return 1
            End If
        Finally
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

    Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

    ''' <summary>
    ''' Returns True only when the count of exported invoices equals the number of Dex894Record
    ''' entries. For example, three invoices with one failing give 2 against 3, so the result is
    ''' False.
    ''' </summary>
    Public Function ParseFiles() As Boolean
        Dim ds As List(Of SimpleDex.BaseDexRecord)
        Try
            ds = SimpleDex.BaseDexRecord.CreateDexRecords(Me.InFiles)
        Catch ex As Exception
            WriteLog("Could not Parse File: """ & InFiles & """")
            Return False
        End Try

        Dim i As Integer
        i = WriteExport(ds)
        Dim invoiceList As String = String.Empty
        If isb.Length > 0 Then
            ' Each exported number is followed by ", ", so dropping the last two characters
            ' removes the trailing separator. For example, "12, 15, " becomes ": 12, 15".
            invoiceList = ": " & isb.ToString(0, isb.Length - 2)
        End If
        If i = 1 Then
            WriteLog("1 Invoice Exported" & invoiceList)
        Else
            WriteLog(i.ToString() & " Invoices Exported" & invoiceList)
        End If
        ' Fails when an invoice could not be exported.
        Return i = ds.FindAll(Function(r) TypeOf r Is SimpleDex.Dex894Record).Count

    End Function

    ''' <summary>
    ''' Shared so that Main can call it. Each entry is flushed right away, so logged lines persist
    ''' even if a later step fails.
    ''' </summary>
    Private Shared Sub WriteLog(ByVal s As String)
        If Not this.LogFile Is Nothing Then
            Log.Write(this.LogFile, "SelteZa", "M"c, s, False)
            this.LogFile.Flush()
        End If
    End Sub

    ''' <summary>
    ''' Flushes after each invoice, so finished invoices reach the output before the next one is
    ''' processed.
    ''' </summary>
    Private Sub WriteToFile(ByVal lines As List(Of String))
        Dim s As String
        For Each s In lines
            Me.OutFile.WriteLine(s)
        Next
        Me.OutFile.Flush()
    End Sub

    ''' <summary>
    ''' Collects the record numbers of successfully exported invoices for the summary log line.
    ''' </summary>
    Dim isb As New StringBuilder

    ''' <summary>
    ''' Records that are not Dex894Record are skipped without a log entry. A failure on one invoice
    ''' is logged and the loop continues. The counter and the number list change only after
    ''' WriteToFile returns.
    ''' </summary>
    Public Function WriteExport(ByVal ds As List(Of SimpleDex.BaseDexRecord)) As Integer
        Dim c As Integer = 0
        For Each X In ds
            If GetType(SimpleDex.Dex894Record).IsInstanceOfType(X) Then
                Try
                    Me.WriteToFile(Me.WriteExport(DirectCast(X, SimpleDex.Dex894Record)))
                    c += 1
                    isb.Append(X.RecNum).Append(", ")
                Catch ex As Exception
                    WriteLog("Could not Export Invoice: " & X.RecNum & ": " & ex.Message)
                End Try
            End If
        Next
        Return c
    End Function

    ''' <summary>
    ''' Lines are keyed by G83 field 1. That key selects the first item-level G72 and the G22 for
    ''' the line. A missing key or a non-numeric value leaves Nothing, which the writers render as
    ''' zeros and blanks. The first record-level G72 feeds the footer.
    ''' </summary>
    Public Function WriteExport(ByVal rec As SimpleDex.Dex894Record) As List(Of String)
        Dim G72 As DexLine
        Dim G22 As DexLine
        Dim r As New List(Of String)
        r.Add(Me.WriteHeader(rec.G82))
        For Each l In rec.G83Lines
            Try
                G72 = rec.ItemLevelG72Lines(CInt(l.Field(1)))(0)
            Catch ex As Exception
                G72 = Nothing
            End Try
            Try
                G22 = rec.G22Line(CInt(l.Field(1)))
            Catch ex As Exception
                G22 = Nothing
            End Try
            r.Add(Me.WriteLine(l, G72, G22))
        Next
        Try
            G72 = rec.RecordLevelG72Lines(0)
        Catch ex As Exception
            G72 = Nothing
        End Try
        r.Add(Me.WriteFooter(rec.G84, G72))
        Return r
    End Function

    ''' <summary>
    ''' Keeps the last len characters. For example, Right("12345", 3) gives "345"; shorter strings
    ''' come back unchanged.
    ''' </summary>
    Public Function Right(ByVal value As String, ByVal len As Integer) As String
        If value.Length <= len Then
            Return value
        Else
            Return value.Substring(value.Length - len, len)
        End If
    End Function

    ''' <summary>
    ''' Text fields are left-aligned: truncated on the right, or padded with spaces to exactly len.
    ''' </summary>
    Public Sub Write(ByVal sb As System.Text.StringBuilder, ByVal value As String, ByVal len As Integer)
        If value.Length > len Then
            value = value.Substring(0, len)
        ElseIf value.Length < len Then
            value = value.PadRight(len, " "c)
        End If
        sb.Append(value)
    End Sub

    ''' <summary>
    ''' Pads with leading zeros, for example "12345" at width 12 becomes "000000012345". Longer
    ''' values keep their leftmost characters.
    ''' </summary>
    Public Sub WriteUPC(ByVal sb As System.Text.StringBuilder, ByVal value As String, ByVal len As Integer)
        If value.Length > len Then
            value = value.Substring(0, len)
        ElseIf value.Length < len Then
            value = value.PadLeft(len, "0"c)
        End If
        sb.Append(value)
    End Sub

    ''' <summary>
    ''' Numbers are right-aligned with zeros. Nothing produces len zeros, because the empty string
    ''' is padded.
    ''' </summary>
    Public Sub Write(ByVal sb As System.Text.StringBuilder, ByVal value As Integer?, ByVal len As Integer)
        Dim v As String = String.Empty
        If value.HasValue Then v = value.Value.ToString
        If v.Length > len Then
            v = v.Substring(0, len)
        ElseIf v.Length < len Then
            v = v.PadLeft(len, "0"c)
        End If
        sb.Append(v)
    End Sub

    Public Sub Write(ByVal sb As System.Text.StringBuilder, ByVal value As Long?, ByVal len As Integer)
        Dim v As String = String.Empty
        If value.HasValue Then v = value.Value.ToString
        If v.Length > len Then
            v = v.Substring(0, len)
        ElseIf v.Length < len Then
            v = v.PadLeft(len, "0"c)
        End If
        sb.Append(v)
    End Sub

    ''' <summary>
    ''' Scales by mul before rounding to a whole number, which gives implied decimals. For example,
    ''' 2.5 with mul 1000 at width 9 becomes "000002500".
    ''' </summary>
    Public Sub Write(ByVal sb As System.Text.StringBuilder, ByVal value As Double?, ByVal mul As Integer, ByVal len As Integer)
        Dim lv As Long? = Nothing
        If value.HasValue Then lv = CType(Math.Round(value.Value * mul), Long)
        Write(sb, lv, len)
    End Sub

    ''' <summary>
    ''' If field 7 holds no date, .Value throws. The exception reaches WriteExport, which logs the
    ''' invoice as failed.
    ''' </summary>
    Public Function WriteHeader(ByVal G82 As DexLine) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(150)
        Write(sb, 1, 1)
        ' Forces exactly three digits: "7" becomes "007" and "1234" becomes "234".
        Write(sb, Right(G82.Field(4), 3).PadLeft(3, "0"c), 3)
        Write(sb, G82.Field(2), 15)
        Write(sb, G82.Field(1), 1)
        Write(sb, G82.Field(3), 9)
        Write(sb, G82.Field(5), 9)
        Write(sb, DexDate.ToDateTime(G82.Field(7)).Value.ToString("yyMMdd"), 6)
        Write(sb, "", 10)
        Write(sb, G82.Field(6), 6)
        Write(sb, DexDate.ToDateTime(G82.Field(7)).Value.ToString("yyyyMMdd"), 8)
        Write(sb, G82.Field(9), 6)
        Write(sb, "", 74)
        Return sb.ToString()
    End Function

    Public Function WriteLine(ByVal G83 As DexLine, ByVal G72 As DexLine, ByVal G22 As DexLine) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(150)
        Write(sb, 2, 1)
        Write(sb, G83.FieldAsInteger(1), 4)
        ' Quantity carries three implied decimals; the value written at width 9 carries four.
        Write(sb, G83.FieldAsDouble(2), 1000, 9)
        Write(sb, G83.Field(3), 2)
        WriteUPC(sb, G83.Field(7), 12)
        Write(sb, G83.FieldAsDouble(8), 10000, 9)
        Write(sb, G83.FieldAsInteger(9), 6)
        Write(sb, G83.Field(10), 20)
        WritePrice(sb, G22)
        ' Quantity is passed so that the allowance can be spread per unit. A missing quantity
        ' makes .Value throw and fails the invoice.
        WriteAdj(sb, G72, G83.FieldAsDouble(2).Value)
        WriteUPC(sb, G83.Field(4), 12)
        Write(sb, "", 6)
        Write(sb, "", 45)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Without a G22, zeros fill the same 7 and 2 widths so later columns stay aligned.
    ''' </summary>
    Private Sub WritePrice(ByVal sb As System.Text.StringBuilder, ByVal G22 As DexLine)
        If Not G22 Is Nothing Then
            Write(sb, G22.FieldAsInteger(2), 7)
            Write(sb, G22.FieldAsInteger(3), 2)
        Else
            Write(sb, 0, 7)
            Write(sb, 0, 2)
        End If

    End Sub

    ''' <summary>
    ''' Priority order: field 8 is an amount in hundredths, divided by quantity. Otherwise field 5,
    ''' multiplied by field 6 and divided by quantity when fields 6 and 7 are present. Otherwise
    ''' field 9 as a percent of field 10, divided by quantity. Otherwise zero. The sign is dropped.
    ''' Example: field 8 "500" with Qty 4 gives 5.00 / 4 = 1.25, written as "000012500".
    ''' </summary>
    Public Sub WriteAdj(ByVal sb As System.Text.StringBuilder, ByVal G72 As DexLine, ByVal Qty As Double)
        If G72 Is Nothing Then
            Write(sb, 0, 9)
            Write(sb, "", 3)
            Write(sb, "", 2)
            Return
        End If
        If Not String.IsNullOrEmpty(G72.Field(8)) Then
            ' A zero quantity writes zero instead of dividing.
            If Qty = 0 Then
                Write(sb, 0, 10000, 9)
            Else
                Write(sb, Math.Abs(CDbl(G72.Field(8)) / 100 / Qty), 10000, 9)
            End If
        ElseIf Not String.IsNullOrEmpty(G72.Field(5)) Then
            If String.IsNullOrEmpty(G72.Field(6)) OrElse String.IsNullOrEmpty(G72.Field(7)) Then
                Write(sb, Math.Abs(CDbl(G72.Field(5))), 10000, 9)
            ElseIf Qty = 0 Then
                Write(sb, 0, 10000, 9)
            Else
                Write(sb, Math.Abs(CDbl(G72.Field(5)) * CDbl(G72.Field(6))) / Qty, 10000, 9)
            End If
        ElseIf Not String.IsNullOrEmpty(G72.Field(9)) AndAlso Not String.IsNullOrEmpty(G72.Field(10)) AndAlso Qty <> 0 Then
            Write(sb, Math.Abs(CDbl(G72.Field(9)) / 100 * CDbl(G72.Field(10))) / Qty, 10000, 9)
        Else
            Write(sb, 0, 10000, 9)
        End If

        ' The two code fields are written after the amount, padded or cut to 3 and 2 characters.
        Write(sb, G72.Field(1), 3)
        Write(sb, G72.Field(2), 2)

    End Sub

    ''' <summary>
    ''' Same priority as WriteAdj, but the totals are not divided by a quantity.
    ''' </summary>
    Public Sub WriteAdjFooter(ByVal sb As System.Text.StringBuilder, ByVal G72 As DexLine)
        If G72 Is Nothing Then
            Write(sb, 0, 9)
            Write(sb, "", 3)
            Write(sb, "", 2)
            Return
        End If
        If Not String.IsNullOrEmpty(G72.Field(8)) Then
            Write(sb, Math.Abs(CDbl(G72.Field(8)) / 100), 10000, 9)
        ElseIf Not String.IsNullOrEmpty(G72.Field(5)) Then
            If String.IsNullOrEmpty(G72.Field(6)) OrElse String.IsNullOrEmpty(G72.Field(7)) Then
                Write(sb, Math.Abs(CDbl(G72.Field(5))), 10000, 9)
            Else
                Write(sb, Math.Abs(CDbl(G72.Field(5)) * CDbl(G72.Field(6))), 10000, 9)
            End If
        ElseIf Not String.IsNullOrEmpty(G72.Field(9)) AndAlso Not String.IsNullOrEmpty(G72.Field(10)) Then
            Write(sb, Math.Abs(CDbl(G72.Field(9)) / 100 * CDbl(G72.Field(10))), 10000, 9)
        Else
            Write(sb, 0, 10000, 9)
        End If

        Write(sb, G72.Field(1), 3)
        Write(sb, G72.Field(2), 2)

    End Sub

    ''' <summary>
    ''' Field 1 is scaled by 1000. Field 2 is in hundredths: "12345" becomes 123.45, then 1234500.
    ''' An empty or non-numeric field makes CDbl throw, which fails the invoice.
    ''' </summary>
    Public Function WriteFooter(ByVal G84 As DexLine, ByVal G72 As DexLine) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(150)
        Write(sb, 3, 1)
        Write(sb, CDbl(G84.Field(1)), 1000, 9)
        Write(sb, CDbl(G84.Field(2)) / 100, 10000, 9)
        WriteAdjFooter(sb, G72)
        Write(sb, "", 108)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Assigned once by Main and read by the shared WriteLog.
    ''' </summary>
    Private Shared this As Main
End Class
