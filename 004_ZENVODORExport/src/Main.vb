' Converts the DEX invoice data named by the first argument into fixed-width text records, read
' through DexSession. Each invoice becomes a header record starting with 1, one record per invoice
' line starting with 2, and a footer record starting with 3. Main stores a single shared instance
' that holds the output and log writers; ParseFiles and the Write helpers then use that instance.
' WriteHeader resets the running totals, WriteLine adds to them and WriteFooter prints them, so
' the records must be written in that order for each invoice.
Imports System.IO
Imports StoreDEX.SimpleDex
Imports StoreDEX

Imports System.Runtime.InteropServices


Public Class Main

    Private InFiles As String
    Private OutFile As StreamWriter
    Private LogFile As StreamWriter

#Region " Win32API "

    Enum ErrorModes As UInt32
        SYSTEM_DEFAULT = &H0
        SEM_FAILCRITICALERRORS = &H1
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        SEM_NOGPFAULTERRORBOX = &H2
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    Public Declare Ansi Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

#End Region

    <STAThread()> _
    Shared Function Main(ByVal args As String()) As Integer
        Try
            'kill the popup message by boxes
            SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
        Catch ex As Exception
        End Try

        Try
            Application.EnableVisualStyles()
        Catch ex As Exception
        End Try

        ' The shared instance must exist before WriteLog is called, because WriteLog reads the log
        ' writer through it.
        [this] = New Main()

        Try
            [this].InFiles = args(0)
        Catch ex As Exception
            ' Return code 2 means no input argument was given; code 1 covers output-open failures
            ' and export failures.
            Return 2
        End Try

        Try
            [this].OutFile = New StreamWriter(args(1))
        Catch ex As IndexOutOfRangeException
            ' Without an output argument, records go to standard output.
            [this].OutFile = New StreamWriter(Console.OpenStandardOutput())
        Catch ex As Exception
            Return 1
        End Try

        Try
            ' The log is opened in append mode; if it can't be opened it stays Nothing, and
            ' WriteLog then writes nothing.
            [this].LogFile = New StreamWriter(args(2), True)
        Catch ex As Exception
            [this].LogFile = Nothing
        End Try

        Try
            If ([this].ParseFiles()) Then
                WriteLog("ZENVODOR Export Finished")
                Return 0
            Else
                WriteLog("ZENVODOR Export  Failed")
                Return 1
            End If
        Catch ex As Exception
            WriteLog("ZENVODOR Export  Failed: " & ex.Message)
            Return 1
        Finally
            Try
                [this].OutFile.Close()
            Catch ex As Exception
            End Try

            Try
                ' LogFile can be Nothing here; the empty Catch absorbs the resulting exception.
                [this].LogFile.Close()
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Per-invoice totals: the raw quantity sum and the TotalAmount sum, written in the footer
    ''' record.
    ''' </summary>
    Private count, amount As Double

    Public Function ParseFiles() As Boolean

        Dim ds As New DexSession(InFiles)

        WriteExport(ds)

        ' Only the wording changes: one invoice gets a fixed "1 Invoices" prefix.
        If ds.InvoiceCount = 1 Then
            WriteLog("1 Invoices Exported: " + ds.InvoiceList)
        Else
            WriteLog(ds.InvoiceCount.ToString + " Invoices Exported: " + ds.InvoiceList)
        End If

        Return True

    End Function

    Private Shared Sub WriteLog(ByVal s As String)
        If Not [this].LogFile Is Nothing Then
            StoreDEX.Log.Write([this].LogFile, "ZENVODORExport", "M"c, s, False)
            [this].LogFile.Flush()
        End If
    End Sub

#Region " Write Zenvodor "
    Public Sub WriteExport(ByVal ds As DexSession)
        For Each inv As DexInvoiceHeader In ds.Invoices
            WriteExport(inv)
        Next
    End Sub

    Public Sub WriteExport(ByVal Invoice As DexInvoiceHeader)

        WriteHeader(Invoice)
        For Each line As DexInvoiceLine In Invoice.Lines
            WriteLine(line)
        Next
        WriteFooter(Invoice)

    End Sub

    ''' <summary>
    ''' Returns the last len characters, for example ("12345", 3) gives "345"; shorter values are
    ''' returned unchanged.
    ''' </summary>
    Public Function Right(ByVal value As String, ByVal len As Integer) As String

        If value.Length <= len Then
            Return value
        Else
            Return value.Substring(value.Length - len, len)
        End If

    End Function

    ''' <summary>
    ''' Text fields are left-aligned and space-padded, and cut on the right, for example ("AB", 4)
    ''' gives "AB  ".
    ''' </summary>
    Public Sub Write(ByVal value As String, ByVal len As Integer)
        If value.Length > len Then
            value = value.Substring(0, len)
        ElseIf value.Length < len Then
            value = value.PadRight(len)
        End If
        OutFile.Write(value)
    End Sub

    ''' <summary>
    ''' Pads with zeros on the left, but an overlong value keeps its leftmost characters.
    ''' </summary>
    Public Sub WriteUPC(ByVal value As String, ByVal len As Integer)
        If value.Length > len Then
            value = value.Substring(0, len)
        ElseIf value.Length < len Then
            value = value.PadLeft(len, "0"c)
        End If
        OutFile.Write(value)
    End Sub

    ''' <summary>
    ''' A minus sign counts toward the width: -5 at width 3 gives "0-5". Truncation keeps the
    ''' leading digits.
    ''' </summary>
    Public Sub Write(ByVal value As Integer, ByVal len As Integer)
        Dim s As String = value.ToString
        If s.Length > len Then
            s = s.Substring(0, len)
        ElseIf s.Length < len Then
            s = s.PadLeft(len, "0"c)
        End If
        OutFile.Write(s)
    End Sub

    Public Sub Write(ByVal value As Long, ByVal len As Integer)
        Dim s As String = value.ToString
        If s.Length > len Then
            s = s.Substring(0, len)
        ElseIf s.Length < len Then
            s = s.PadLeft(len, "0"c)
        End If
        OutFile.Write(s)
    End Sub

    ''' <summary>
    ''' Writes implied decimals. For example, 2.5 with mul 1000 and width 9 becomes 2500, written as
    ''' "000002500". Math.Round rounds midpoints to even.
    ''' </summary>
    Public Sub Write(ByVal value As Double, ByVal mul As Integer, ByVal len As Integer)
        Write(CLng(Math.Round(value * mul)), len)
    End Sub

    Public Sub WriteHeader(ByVal Invoice As DexInvoiceHeader)

        Write(1, 1)
        ' The last three characters of the location are zero-padded to three, so "7" becomes
        ' "007".
        Write(Right(Invoice.ReceiverLocation, 3).PadLeft(3, "0"c), 3)
        Write(Invoice.RecNum, 15)
        Write(Invoice.DCFlag, 1)
        Write(Invoice.StoreDUNS, 9)
        Write(Invoice.VendorDUNS, 9)
        Write(Invoice.Date.ToString("yyMMdd"), 6)
        Write(Invoice.ShippersComID, 10)
        Write(Invoice.ShippersLocation, 6)
        Write(Invoice.Date.ToString("yyyyMMdd"), 8)
        Write(Invoice.PO, 6)
        ' Space filler that completes the header record.
        Write("", 74)

        OutFile.WriteLine()

        count = 0
        amount = 0

    End Sub

    Public Sub WriteLine(ByVal Line As DexInvoiceLine)

        Write(2, 1)
        Write(Line.Index, 4)
        Write(Line.Qty, 1000, 9)
        ' The raw quantity is added here; the footer scales the sum by 1000.
        count += Line.Qty
        Write(Line.UOM, 2)
        WriteUPC(Line.UPC07, 12)
        Write(Line.Cost, 10000, 9)
        ' The footer total sums TotalAmount, not the Cost written on this line.
        amount = amount + Line.TotalAmount
        Write(Line.Pack, 6)
        Write(Line.Description, 20)

        Write(Line.RetailPrice.GetValueOrDefault(0), 100, 7)
        Write(Line.RetailMultiple.GetValueOrDefault(0), 2)


        ' Only the first line charge is exported; any further charges on the line are not written.
        If Line.InvoiceLineCharges.Count > 0 Then
            WriteAdj(Line.InvoiceLineCharges(0), Line.Qty)
        Else
            WriteAdj()
        End If

        WriteUPC(Line.UPC04, 12)
        Write("", 6)
        Write("", 45)

        OutFile.WriteLine()
    End Sub

    Public Sub WriteAdj(ByVal charge As DexInvoiceCharge, ByVal qty As Double)
        ' Math.Abs removes the sign, so allowances and charges print the same way.
        Write(Math.Abs(charge.AmountPerQty(qty)), 10000, 9)
        Write(charge.Code, 3)
        Write(charge.MethodOfHandling, 2)
    End Sub

    Public Sub WriteAdj(ByVal charge As DexInvoiceCharge)
        Write(Math.Abs(charge.Amount), 10000, 9)
        Write(charge.Code, 3)
        Write(charge.MethodOfHandling, 2)
    End Sub

    ''' <summary>
    ''' The empty adjustment keeps the same 14-character width (9 + 3 + 2) as a real one.
    ''' </summary>
    Public Sub WriteAdj()
        Write(0, 9)
        Write("", 3)
        Write(0, 2)
    End Sub

    Public Sub WriteFooter(ByVal Invoice As DexInvoiceHeader)

        Write(3, 1)
        Write(count, 1000, 9)
        Write(amount, 10000, 9)

        ' Only the first invoice-level charge appears in the footer.
        If Invoice.InvoiceCharges.Count > 0 Then
            WriteAdj(Invoice.InvoiceCharges(0))
        Else
            WriteAdj()
        End If

        Write("", 108)

        OutFile.WriteLine()
        ' Flushing after each invoice puts completed invoices in the output even if a later one
        ' fails.
        OutFile.Flush()

    End Sub

#End Region

#Region " This Singleton "

    'Singleton Implementation
    Private Shared [this] As Main

#End Region

End Class
