Imports System.ComponentModel
Imports StoreDEX
Imports StoreDEX.SimpleDex

<Collection("serial")>
Public Class SessionTests

    ''' <summary>
    ''' An ST..SE set with its G85 and SE count.
    ''' </summary>
    Private Shared Function DexSet(ByVal id As String, ByVal n As Integer, ByVal ParamArray body() As String) As String
        ' n gives the same four-digit control number to ST and SE.
        Dim t As String = "ST*" & id & "*" & n.ToString("0000") & vbCrLf
        For Each l As String In body
            t &= l & vbCrLf
        Next
        ' The G85 is taken before it is appended, over ST and the body lines only.
        t &= "G85*" & CRC.Cal(t).ToString("X4") & vbCrLf
        ' The count adds ST, G85 and SE to the body, so DexSet("895", 1, Ack, "G86*0000") ends
        ' with "SE*5*0001".
        Return t & "SE*" & (body.Length + 3).ToString & "*" & n.ToString("0000") & vbCrLf
    End Function

    Private Shared Function NewFolder() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' An answer to INV1 with no G89 lines; adjustment number 1 is what the viewer shows for INV1.
    ''' </summary>
    Private Const Ack As String = "G87*R*D*INV1*C0DE*1"

    ''' <summary>
    ''' A session folder: invoices INV1 (debit) and INV2 (credit) in a.894, a plain acknowledgment
    ''' of INV1 in b.895.
    ''' </summary>
    Private Shared Function MakeSession() As String
        Dim d As String = NewFolder()
        ' INV1 has two items, a G72 charge on item 1 and an invoice-level G72 after LE; INV2, a
        ' credit, has one item with two G72 charges.
        IO.File.WriteAllText(IO.Path.Combine(d, "a.894"), "DXS*VEND1*DX*004010UCS*1" & vbCrLf &
            DexSet("894", 1, "G82*D*INV1*111111111*0042*222222222*SHIP1*20261210**PO1", "LS*0100",
                   "G83*1*12*CA*012345678905***012345678912*1.25*12*COLA", "G22**199*1", "G72*A*02***0.10*12*CA",
                   "G83*2*6*EA*023456789016***023456789013*2.5*1*CHIPS", "LE*0100", "G72*F*06******500", "G84*18*3000") &
            DexSet("894", 2, "G82*C*INV2*111111111*0042*222222222*SHIP1*20261211**PO2", "LS*0100",
                   "G83*1*2*CA*012345678905***012345678912*1.25*12*COLA", "G72*C*02*******2*50", "G72*A*06***0.25",
                   "LE*0100", "G84*2*250") &
            "DXE*1*2" & vbCrLf)
        ' The answer file sits next to the invoices, so each session read of the folder pairs INV1
        ' with its acknowledgment.
        IO.File.WriteAllText(IO.Path.Combine(d, "b.895"), "DXS*STORE*DX*004010UCS*0" & vbCrLf & DexSet("895", 1, Ack, "G86*0000") & "DXE*0*1" & vbCrLf)
        Return d
    End Function

    Private Shared Function Export(ByVal s As DexSession, ByVal xml As Boolean) As String
        Dim w As New IO.StringWriter
        ' Both exports go to memory; the text is what CreateDexAdjustment and DEXAdjuster read
        ' back.
        If xml Then s.ExportXmlFile(w) Else s.ExportTabFile(w)
        Return w.ToString
    End Function

    <Fact>
    Public Sub ZenvodorExportJob()
        Dim d As String = MakeSession()
        Dim out As String = IO.Path.Combine(d, "out.txt")
        Dim log As String = IO.Path.Combine(d, "out.log")
        ' Arguments are the session folder, the output and the log; the two invoices give seven
        ' fixed-width lines.
        Assert.Equal(0, ZENVODORExport.Main.Main(New String() {d, out, log}))
        Dim r() As String = IO.File.ReadAllLines(out)
        Assert.Equal(7, r.Length)
        ' The header carries the DXS sender VEND1 beside the invoice, store and ship-to numbers.
        Assert.StartsWith("1042INV1           D111111111222222222261210VEND1     SHIP1 20261210PO1   ", r(0))
        Assert.StartsWith("20001000012000CA012345678912000012500000012COLA                000019901000001000A  02012345678905", r(1))
        ' A line without a charge: blank charge, handling code "00".
        Assert.StartsWith("20002000006000EA023456789013000025000000001CHIPS               000000000000000000   00023456789016", r(2))
        Assert.StartsWith("3000018000000300000000050000F  06", r(3))
        Assert.StartsWith("20001000002000CA012345678912000012500000012COLA                000000000000005000C  02", r(5))
        Assert.Contains("2 Invoices Exported: INV1, INV2", IO.File.ReadAllText(log))
        ' With no arguments the exit code is 2, apart from the 1 for a failed export.
        Assert.Equal(2, ZENVODORExport.Main.Main(New String() {}))
        ' A quantity too large to write fails the run, and the log says so.
        Dim a As String = IO.Path.Combine(d, "a.894")
        ' The session's own a.894 is rewritten, and this run is given that file rather than the
        ' folder.
        IO.File.WriteAllText(a, IO.File.ReadAllText(a).Replace("G83*1*12*CA", "G83*1*99999999999999999999*CA"))
        Assert.Equal(1, ZENVODORExport.Main.Main(New String() {a, out, log}))
        Assert.Contains("ZENVODOR Export  Failed", IO.File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub ViewerJob()
        Dim d As String = MakeSession()
        ' The form loads the session folder at once; its grids are found by name across nested
        ' controls.
        Using f As New DEXFileViewer.Main(d)
            Dim head As System.Windows.Forms.DataGridView = CType(f.Controls.Find("DGHead", True)(0), System.Windows.Forms.DataGridView)
            Dim detail As System.Windows.Forms.DataGridView = CType(f.Controls.Find("DGDetail", True)(0), System.Windows.Forms.DataGridView)
            Dim recs As System.Windows.Forms.DataGridView = CType(f.Controls.Find("DGRecords", True)(0), System.Windows.Forms.DataGridView)
            Dim files As System.Windows.Forms.ListBox = CType(f.Controls.Find("LBFiles", True)(0), System.Windows.Forms.ListBox)
            Assert.Equal(2, head.Rows.Count)
            Assert.Equal("Acknowledged", head.Rows(0).Cells("DGCStatus").Value)
            ' INV1's row takes its status and adjustment number 1 from the G87 in b.895.
            Assert.Equal(1, head.Rows(0).Cells("DGCAdj").Value)
            head.CurrentCell = head.Rows(1).Cells(0)
            ' Making INV2's row current fills the detail grid with its one item; the record grid
            ' lists all three sets, two from a.894 and one from b.895.
            Assert.Equal(1, detail.Rows.Count)
            Assert.Equal("CA", detail.Rows(0).Cells("DGCUOM").Value)
            Assert.Equal(3, recs.Rows.Count)
            ' Choosing the second file shows its raw text unchanged.
            files.SelectedIndex = 1
            Assert.Equal(IO.File.ReadAllText(IO.Path.Combine(d, "b.895")), f.Controls.Find("TxtFileInfo", True)(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub AdjusterJob()
        Dim d As String = MakeSession()
        Dim exp As String = IO.Path.Combine(d, "export.txt")
        ' In the tab export CHIPS is followed by its quantity, so this lowers INV1's CHIPS from 6
        ' to 4.
        IO.File.WriteAllText(exp, Export(New DexSession(d), False).Replace("CHIPS" & vbTab & "6", "CHIPS" & vbTab & "4"))
        Dim out As String = IO.Path.Combine(d, "out.895")
        Dim log As String = IO.Path.Combine(NewFolder(), "adj.log")
        ' An answer path that cannot be created fails; nothing goes to standard output instead.
        Assert.Equal(1, DEXAdjuster.Main.Main(New String() {d, exp, IO.Path.Combine(d, "none", "out.895"), log}))
        ' The answer is written into the session folder d, so the session read again below also
        ' reads it.
        Assert.Equal(0, DEXAdjuster.Main.Main(New String() {d, exp, out, log}))
        Dim r As List(Of BaseDexRecord) = BaseDexRecord.CreateDexRecords(out)
        Assert.Equal("INV1", r(0).RecNum)
        Assert.Equal(BaseDexRecord.ErrorCodeType.None, r(0).ErrorCode)
        ' A copy of the export text used is kept under DataDir in adjuster_archive.
        Dim archive As String = IO.Path.Combine(DexSettings.Value.DataDir, "adjuster_archive")
        Assert.Contains(IO.Directory.GetFiles(archive), Function(a) IO.File.ReadAllText(a) = IO.File.ReadAllText(exp))
        ' INV1's last adjustment number rises from the acknowledgment's 1 to the new answer's 2.
        Assert.Equal(2, New DexSession(d).Invoices(0).LastAdj)
    End Sub

    <Fact>
    Public Sub AdjusterFailures()
        Dim d As String = MakeSession()
        Dim exp As String = IO.Path.Combine(d, "export.xml")
        ' The XML export is used unchanged, so the first run finds nothing to answer.
        IO.File.WriteAllText(exp, Export(New DexSession(d), True))
        Dim log As String = IO.Path.Combine(NewFolder(), "adj.log")
        Assert.Equal(1, DEXAdjuster.Main.Main(New String() {d, exp, IO.Path.Combine(d, "out.895"), log}))
        ' An empty folder holds no invoices at all; both failures go to the same log, which keeps
        ' both messages.
        Assert.Equal(1, DEXAdjuster.Main.Main(New String() {NewFolder(), exp, IO.Path.Combine(d, "out2.895"), log}))
        Dim t As String = IO.File.ReadAllText(log)
        Assert.Contains("DexAdjuster Failed No Changes Found", t)
        Assert.Contains("DexAdjuster Failed No Adjustable Invoices Found", t)
    End Sub

    Private Shared Function G85(ByVal r As BaseDexRecord) As String
        ' Takes the first G85 value in a record's text.
        Return Text.RegularExpressions.Regex.Match(r.Text, "G85\*(\w+)").Groups(1).Value
    End Function

    <Fact>
    Public Sub StatusFromAnswerSets()
        Dim d As String = MakeSession()
        Dim s As New DexSession(d)
        ' Records 0 and 1 are a.894's sets and record 2 is b.895's answer, so INV1's last check
        ' comes from the answer while INV2, unanswered, keeps its own G85.
        Assert.Equal("INV1, INV2", s.InvoiceList)
        Assert.Equal(DexInvoiceHeader.StatusType.Acknowledged, s.Invoices(0).Status)
        Assert.Equal(G85(s.Records(2)), s.Invoices(0).LastCheckValue)
        Assert.Equal("Open", s.Invoices(1).StatusText)
        Assert.Equal(0, s.Invoices(1).LastAdj)
        Assert.Equal(G85(s.Records(1)), s.Invoices(1).LastCheckValue)
        ' An adjustment carrying G89 lines wins over the acknowledgment, and its G85 becomes the last check.
        IO.File.WriteAllText(IO.Path.Combine(d, "c.895"), DexSet("895", 1, "G87*R*D*INV1*ABCD*2", "G89*1*10*CA", "G84*16*2750", "G86*0000"))
        ' c.895 becomes record 3, and the session must be read again to see it.
        s = New DexSession(d)
        Assert.Equal(DexInvoiceHeader.StatusType.Adjusted, s.Invoices(0).Status)
        Assert.Equal(2, s.Invoices(0).LastAdj)
        Assert.Equal(G85(s.Records(3)), s.Invoices(0).LastCheckValue)
    End Sub

    <Fact>
    Public Sub ChargeAmounts()
        Dim s As New DexSession(MakeSession())
        ' Rate times quantity: 0.10 x 12 in all, 0.10 per unit of the 12.
        Dim c As DexInvoiceCharge = s.Invoices(0).Lines(0).InvoiceLineCharges(0)
        ' Traced: 0.10 times 12 is 1.2, and 1.2 over 12 units is 0.1; zero units give 0 rather
        ' than a division error.
        Assert.Equal(1.2, c.Amount, 6)
        Assert.Equal(0.1, c.AmountPerQty(12), 6)
        Assert.Equal(0, c.AmountPerQty(0))
        ' A total in cents.
        c = s.Invoices(0).InvoiceCharges(0)
        ' 500 cents is 5, and 5 over 10 units is 0.5.
        Assert.Equal(5, c.Amount, 6)
        Assert.Equal(0.5, c.AmountPerQty(10), 6)
        ' Percent of a dollar basis, then a bare rate, which is already per unit.
        c = s.Invoices(1).Lines(0).InvoiceLineCharges(0)
        ' 2 percent of 50 is 1, over 2 units 0.5; the bare rate 0.25 stays 0.25 whatever the
        ' quantity, even 0.
        Assert.Equal(1, c.Amount, 6)
        Assert.Equal(0.5, c.AmountPerQty(2), 6)
        c = s.Invoices(1).Lines(0).InvoiceLineCharges(1)
        Assert.Equal(0.25, c.Amount, 6)
        Assert.Equal(0.25, c.AmountPerQty(0), 6)
    End Sub

    <Fact>
    Public Sub ExportsReadBackByCreateDexAdjustment()
        Dim s As New DexSession(MakeSession())
        Dim logged As New List(Of String)
        Dim result As String = Nothing
        Dim w As New IO.StringWriter

        Dim xml As String = Export(s, True)
        Assert.StartsWith("<?xml", xml)
        ' Both invoices change: one set each, with its own totals.
        Assert.True(s.CreateDexAdjustment(xml.Replace("<Qty>6</Qty>", "<Qty>4</Qty>").Replace("<Qty>2</Qty>", "<Qty>3</Qty>"), w, result, AddressOf logged.Add))
        Dim l() As String = DexLine.SplitDexTextLines(w.ToString)
        Assert.Equal("DXS*" & DexSettings.Value.CommID & "*DX*004010UCS*0", l(0))
        ' INV1 was last answered with number 1, so this is 2; INV2, never answered, gets 1; both
        ' use today's date.
        Assert.Equal("G87*R*D*INV1*" & s.Invoices(0).LastCheckValue & "*2*" & Now.ToString("yyyyMMdd"), l(2))
        Assert.Equal("G89*2*4*EA*023456789016****2.5*1", l(3))
        ' The total counts items only: 12 + 4 units, and 30.00 less 2 CHIPS at 2.5 is 25.00,
        ' written in cents as 2500.
        Assert.Equal("G84*16*2500", l(4))
        Assert.Equal("SE*7*0001", l(7))
        Assert.Equal("G87*R*C*INV2*" & s.Invoices(1).LastCheckValue & "*1*" & Now.ToString("yyyyMMdd"), l(9))
        ' INV2: 3 COLA at 1.25 is 3.75, written as 375.
        Assert.Equal("G84*3*375", l(11))
        Assert.Equal("DXE*0*2", l(15))
        ' Every set written must read back with no error code.
        Assert.All(BaseDexRecord.CreateDexRecords(w.ToString), Sub(r) Assert.Equal(BaseDexRecord.ErrorCodeType.None, r.ErrorCode))

        ' Tab rows: a cost change on the credit, and an invoice the session does not hold.
        Dim tab As String = Export(s, False)
        Assert.StartsWith("RecNum" & vbTab & "Index" & vbTab & "UPC", tab)
        w = New IO.StringWriter
        ' COLA's cost on INV2 drops from 1.25 to 1; the added row names INV9, which the session
        ' lacks, so it is logged and the rest still answered.
        Assert.True(s.CreateDexAdjustment(tab.Replace("COLA" & vbTab & "2" & vbTab & "CA" & vbTab & "1.25", "COLA" & vbTab & "2" & vbTab & "CA" & vbTab & "1") & "INV9" & vbTab & "1" & vbTab & vbTab & vbTab & "1" & vbTab & vbTab & "1" & vbTab & "1", w, result, AddressOf logged.Add))
        Assert.Contains("G87*R*C*INV2*", w.ToString)
        Assert.Contains("G89*1*2*CA*012345678905****1*12", w.ToString)
        Assert.Contains("Invoice INV9 Not Found", logged)

        ' The unchanged tab text gives False, and result reports why.
        Assert.False(s.CreateDexAdjustment(tab, New IO.StringWriter, result, AddressOf logged.Add))
        Assert.Equal("No Changes Found", result)
    End Sub

    <Fact>
    Public Sub ViewerSortAndFilterLists()
        Dim d As String = MakeSession()
        Dim s As New DexSession(d)
        Dim invs As New DEXFileViewer.InvoiceList
        invs.Set(s.Invoices)
        Assert.Equal("INV1", invs(0).RecNum)
        ' Sorting goes through IBindingList with a property descriptor, as a bound grid column
        ' would sort it.
        DirectCast(invs, IBindingList).ApplySort(TypeDescriptor.GetProperties(GetType(DexInvoiceHeader))("StatusText"), ListSortDirection.Ascending)
        Assert.Equal("INV2", invs(0).RecNum)

        Dim lines As New DEXFileViewer.LineList
        lines.Set(invs)
        ' Set alone shows no lines; the RecNumFilter chooses which invoice's lines appear, here
        ' INV1's items 1 and 2.
        Assert.Equal(0, lines.Count)
        lines.RecNumFilter = "INV1"
        Assert.Equal(New Integer() {1, 2}, lines.Select(Function(l) l.Index))
        DirectCast(lines, IBindingList).ApplySort(TypeDescriptor.GetProperties(GetType(DexInvoiceLine))("UOM"), ListSortDirection.Descending)
        ' Descending by UOM puts INV1's EA line before its CA line.
        Assert.Equal("EA", lines(0).UOM)

        Dim files As New DEXFileViewer.FileList
        files.Set(s.Files)
        ' Files are listed by name in folder order.
        Assert.Equal(New String() {"a.894", "b.895"}, files.Select(Function(f) f.Name))
    End Sub

End Class
