''' <summary>
''' Feeds DEX text to the DSDexSchema checker and collects the errors it raises through its shared
''' ErrorFound event, each as its line, start offset, length and message, along with the version it
''' returns and its segment count. Because the events and TotalFileSegs are shared, every handler is
''' added just around one check and removed in Finally, and the class runs in the "serial"
''' collection. One test drives the DEXFileDebugger form, checking that its error grid matches the
''' checker and that clicking an error selects the faulty field.
''' </summary>
<Collection("serial")>
Public Class SchemaTests

    Private Shared Function SampleText() As String
        ' Goes two folders up from the test output to the samples folder, not the copy beside the
        ' assembly that CoreTests reads.
        Return IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "samples", "batch.894"))
    End Function

    ''' <summary>
    ''' Tests text and gives each error as "line start length message".
    ''' </summary>
    Private Shared Function Errors(ByVal text As String, Optional ByRef version As String = Nothing) As List(Of String)
        Dim r As New List(Of String)
        ' Line is 1-based and Start a 0-based offset within that line; a missing element is
        ' reported with length 0.
        Dim h As StoreDEX.DSDexSchema.ErrorFoundEventHandler = Sub(e) r.Add(e.Line & " " & e.Start & " " & e.Length & " " & e.Msg)
        AddHandler StoreDEX.DSDexSchema.ErrorFound, h
        Try
            version = StoreDEX.DSDexSchema.TestDexFile(New IO.StringReader(text))
        Finally
            ' Removing the handler in Finally keeps a throwing check from leaving the lambda
            ' attached, where it would gather later tests' errors.
            RemoveHandler StoreDEX.DSDexSchema.ErrorFound, h
        End Try
        Return r
    End Function

    <Fact>
    Public Sub DebuggerListsErrorsAndSelectsTheClickedField()
        ' Three faults: "6X" in a quantity, which also breaks the first set's G85; an unknown ZZ9
        ' line after the first SE, which moves later lines down one; and the second SE count
        ' lowered from 9 to 8.
        Dim bad As String = SampleText().Replace("G83*2*6*EA", "G83*2*6X*EA") _
            .Replace("SE*15*0001" & vbCrLf, "SE*15*0001" & vbCrLf & "ZZ9*1" & vbCrLf).Replace("SE*9*0002", "SE*8*0002")
        Dim f As String = IO.Path.GetTempFileName
        Dim f2 As String = IO.Path.GetTempFileName
        IO.File.WriteAllText(f, bad)
        Dim m As New DEXFileDebugger.Main(f)
        Try
            m.Show()
            Windows.Forms.Application.DoEvents()
            Dim dg As Windows.Forms.DataGridView = DirectCast(m.Controls.Find("DGErr", True)(0), Windows.Forms.DataGridView)
            ' Each row reads as its line number and message, from cells 0 and 1.
            Dim rows = Function() dg.Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value).ToArray
            ' OnCellClick is protected, so it is invoked by reflection on column 1 of the given
            ' row, as a mouse click on that cell would be handled.
            Dim click = Sub(row As Integer) GetType(Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
                .Invoke(dg, New Object() {New Windows.Forms.DataGridViewCellEventArgs(1, row)})
            Assert.Equal(New String() {"8 G83-02: '6X' is not of type R", _
                "15 G85-01: integrity check 'C56E' does not match 'E331'", _
                "17 Unknown segment 'ZZ9'", _
                "26 SE-01: 9 segments counted, SE says '8'"}, rows())

            click(0)
            Dim txt As Windows.Forms.RichTextBox = DirectCast(m.Controls.Find("Txt", True)(0), Windows.Forms.RichTextBox)
            ' Clicking selects just the faulty element, and the text box shows each line with a
            ' two-digit number, a ">" marker and a tab.
            Assert.Equal("6X", txt.SelectedText)
            Assert.StartsWith("08 >" & vbTab & "G83*2*6X", txt.Lines(7))

            ' Then another batch, set as File > Open sets it.
            IO.File.WriteAllText(f2, SampleText().Replace("G85*8FFB", "G85*8FFC").Replace("DXE*1*2", "DXE*1*3"))
            ' File is a non-public property; setting it reloads and rechecks, and the grid then
            ' lists only the new file's two errors, none from the first file.
            GetType(DEXFileDebugger.Main).GetProperty("File", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(m, f2)
            Assert.Equal(New String() {"24 G85-01: integrity check '8FFC' does not match '8FFB'", "26 DXE-02: 2 sets counted, DXE says '3'"}, rows())
            click(0)
            Assert.Equal("8FFC", txt.SelectedText)
            Assert.StartsWith("24 >" & vbTab & "G85*8FFC", txt.Lines(23))
        Finally
            ' Runs even when an assert fails, so the form is closed and both temp files removed.
            m.Dispose()
            IO.File.Delete(f)
            IO.File.Delete(f2)
        End Try
    End Sub

    <Fact>
    Public Sub BatchAndAcknowledgmentTestClean()
        ' An 895 acknowledgment as 014 writes it.
        Dim ack As String = "ST*895*0001" & vbCrLf & "G87*R*D*INV1001*C56E*1" & vbCrLf
        ' The G86 signature covers the ST and G87 lines, then G85 covers ST through G86, and SE
        ' counts ST, G87, G86, G85 and SE as five.
        ack &= "G86*" & StoreDEX.CRC.GenerateSignature(ack, &H1234) & vbCrLf
        ack &= "G85*" & StoreDEX.CRC.Cal(ack).ToString("X4") & vbCrLf & "SE*5*0001" & vbCrLf
        Dim ver As String = Nothing
        Assert.Empty(Errors("DXS*STORE00001*DX*004010UCS*0" & vbCrLf & ack & "DXE*0*1" & vbCrLf, ver))

        Dim segs As Integer = 0
        Dim scans As Integer = 0
        ' Each of the sample's 26 segments should raise SegmentTested and ScanField once.
        Dim h1 As StoreDEX.DSDexSchema.SegmentTestedEventHandler = Sub(l) segs += 1
        Dim h2 As StoreDEX.DSDexSchema.ScanFieldEventHandler = Sub(l, i) scans += 1
        AddHandler StoreDEX.DSDexSchema.SegmentTested, h1
        AddHandler StoreDEX.DSDexSchema.ScanField, h2
        Try
            Assert.Empty(Errors(SampleText(), ver))
        Finally
            RemoveHandler StoreDEX.DSDexSchema.SegmentTested, h1
            RemoveHandler StoreDEX.DSDexSchema.ScanField, h2
        End Try
        Assert.Equal("004010UCS", ver)
        ' TotalFileSegs holds the count of the last text checked, the sample, not the
        ' acknowledgment checked before it.
        Assert.Equal(26, StoreDEX.DSDexSchema.TotalFileSegs)
        Assert.Equal(26, segs)
        Assert.Equal(26, scans)
    End Sub

    <Fact>
    Public Sub ElementRules()
        ' Lines stand alone with no ST or SE, so only element rules are reported, never set rules.
        Dim t As String = String.Join(vbCrLf, New String() { _
            "G82*D*INV1*123*0042*987654321*SHIP01*20261310", _
            "G84*18", _
            "LS*0100*9", _
            "G87*R*D*INV1*C5-E*x", _
            "G83*1*1.5.0*CA"})
        ' Offsets traced: "123" starts after the 11 characters of "G82*D*INV1*", the missing
        ' G84-02 sits at the end of the six-character "G84*18", and the extra LS element starts at
        ' offset 8.
        Assert.Equal(New String() { _
            "1 11 3 G82-03: length 3 not within 9-13", _
            "1 37 8 G82-07: '20261310' is not of type DT", _
            "2 6 0 G84-02: mandatory element missing", _
            "3 8 1 LS: 2 elements, at most 1", _
            "4 13 4 G87-04: 'C5-E' is not of type ID", _
            "4 18 1 G87-05: 'x' is not of type N", _
            "5 6 5 G83-02: '1.5.0' is not of type R"}, Errors(t))
    End Sub

    <Fact>
    Public Sub SetRules()
        ' One stray SE, a set with a wrong G85, count and control number, a set cut off by DXE,
        ' and a last set cut off by the end of text.
        Dim t As String = String.Join(vbCrLf, New String() { _
            "DXS*V*DX*004010UCS*0", "SE*2*0001", _
            "ST*895*0001", "G86*1", "G85*0000", "SE*5*0002", _
            "ST*895*0003", "G86*1", "DXE*0*3", "ST*895*0004"})
        ' The expected value is taken the way the checker must take it: over the ST and G86 lines
        ' each ended by CRLF, which String.Join supplies.
        Dim cv As String = StoreDEX.CRC.Cal("ST*895*0001" & vbCrLf & "G86*1" & vbCrLf).ToString("X4")
        ' The cut-off set 0003 is reported on the DXE line, the final one on its own ST line; DXE
        ' counts only the one set closed by a matching SE.
        Assert.Equal(New String() { _
            "2 0 9 SE without ST", _
            "5 4 4 G85-01: integrity check '0000' does not match '" & cv & "'", _
            "6 3 1 SE-01: 4 segments counted, SE says '5'", _
            "6 5 4 SE-02: control number '0002' does not match ST '0001'", _
            "9 0 7 Set 0003 has no SE", _
            "9 6 1 DXE-02: 1 sets counted, DXE says '3'", _
            "10 0 11 Set 0004 has no SE"}, Errors(t))
    End Sub

End Class
