Imports StoreDEX
Imports StoreDEX.SimpleDex

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of 005, 006, 010, 012 and 014, and the DEX rules they rest on.
''' </summary>
Public Class CoreTests

    ''' <summary>
    ''' Read once from batch.894 beside the test assembly and shared by every test in this class;
    ''' tests pass altered copies made with Replace and never change the shared text.
    ''' </summary>
    Private Shared ReadOnly Batch As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "batch.894"))

    ''' <summary>
    ''' Gives the programs whose Main takes file names a real path for in-memory text; the temp file
    ''' is left behind after the test.
    ''' </summary>
    Private Shared Function TempFile(ByVal text As String) As String
        Dim f As String = IO.Path.GetTempFileName
        IO.File.WriteAllText(f, text)
        Return f
    End Function

    ''' <summary>
    ''' Builds one set with the right G85 and SE, as a vendor or a supplier would send it.
    ''' </summary>
    Private Shared Function MakeSet(ByVal ParamArray lines() As String) As String
        ' Each given line is ended by CRLF before the check is taken, so the G85 value covers
        ' exactly the text from ST through the last body line.
        Dim sb As New Text.StringBuilder
        For Each l As String In lines
            sb.Append(l).Append(vbCrLf)
        Next
        ' The CRC is taken from sb.ToString before G85 is appended, so the G85 line never covers
        ' itself.
        sb.Append("G85*").Append(CRC.Cal(sb.ToString).ToString("X4")).Append(vbCrLf)
        ' The count adds the G85 and SE lines to the lines given, so MakeSet("ST*894*0001",
        ' "G82*D*X") ends with "SE*4*0001".
        sb.Append("SE*").Append(lines.Length + 2).Append("*0001").Append(vbCrLf)
        Return sb.ToString
    End Function

    <Fact>
    Public Sub IntegrityCheckerCountsWrongG85()
        ' Main returns 0 when the batch is unchanged and 1 once a single G85 value is off by one
        ' hex digit.
        Assert.Equal(0, DexIntegrityChecker.Main.Main(New String() {TempFile(Batch)}))
        Assert.Equal(1, DexIntegrityChecker.Main.Main(New String() {TempFile(Batch.Replace("G85*C56E", "G85*C56F"))}))
        ' A named file that is missing fails; standard input is not read in its place.
        Dim si As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DexIntegrityChecker.exe") & """ missing.894") With {.UseShellExecute = False, .RedirectStandardInput = True}
        ' Runs the built checker under mono as its own process so its real exit code and stdin
        ' handling can be observed; closing stdin at once means a program that fell back to
        ' standard input would meet end of input rather than wait.
        Using p As Process = Process.Start(si)
            p.StandardInput.Close()
            ' WaitForExit has no timeout, so a checker that never exits would hang the test run.
            p.WaitForExit()
            Assert.Equal(1, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub AutoAckMakerAcknowledgesEachInvoice()
        Dim outf As String = IO.Path.GetTempFileName, logf As String = IO.Path.GetTempFileName
        ' Arguments are the input batch, the output file and the log; both output files start
        ' empty from GetTempFileName.
        Assert.Equal(0, AutoAckMaker.Main.Main(New String() {TempFile(Batch), outf, logf}))
        ' Each invoice gets a five-segment set, so the second set runs from l(6) to its SE at
        ' l(10), and DXE at l(11) counts two sets.
        Dim l() As String = DexLine.SplitDexTextLines(IO.File.ReadAllText(outf))
        Assert.Equal("DXS*" & DexSettings.Value.CommID & "*DX*004010UCS*0", l(0))
        Assert.Equal("G87*R*C*INV1002*8FFB*1", l(7))
        Assert.Equal("SE*5*0002", l(10))
        Assert.Equal("DXE*0*2", l(11))
        ' The acknowledgments written here must themselves pass the integrity checker, so each G85
        ' they carry matches its set.
        Assert.Equal(0, DexIntegrityChecker.Main.Main(New String() {outf}))
        Assert.Equal(3, IO.File.ReadAllLines(logf).Length)
        ' A batch without item loops has nothing to acknowledge.
        Assert.Equal(1, AutoAckMaker.Main.Main(New String() {TempFile(MakeSet("ST*894*0001", "G82*D*X")), IO.Path.GetTempFileName}))
    End Sub

    <Fact>
    Public Sub G84AckMakerAnswersSupplierAdjustmentsOnly()
        ' Split, adj holds ST, G87, G84, G85 and SE at indexes 0 to 4, so index 3 is the G85 line
        ' used in the expected answer below.
        Dim adj As String = MakeSet("ST*895*0001", "G87*S*D*INV1001*C56E*2*20261212", "G84*18*2900")
        Dim outf As String = IO.Path.GetTempFileName
        ' A set without G85 is not acknowledged and takes no control number.
        Dim noG85 As String = "ST*895*0003" & vbCrLf & "G87*S*D*INV9*C56E*2" & vbCrLf & "G84*1*1" & vbCrLf & "SE*4*0003" & vbCrLf
        ' Of the three sets only adj is answered: one set in the output, numbered 0001 because the
        ' set without G85 took no number.
        Assert.Equal(0, G84AckMaker.Main.Main(New String() {TempFile(noG85 & adj & MakeSet("ST*895*0002", "G87*S*C*INV1002*8FFB*1", "G88*X", "G84*2*250")), outf}))
        Dim l() As String = DexLine.SplitDexTextLines(IO.File.ReadAllText(outf))
        Assert.Equal("ST*895*0001", l(1))
        ' The answer repeats the G85 value of the supplier's own set and raises the adjustment
        ' number from 2 to 3, keeping the date 20261212.
        Assert.Equal("G87*R*D*INV1001*" & New DexLine(DexLine.SplitDexTextLines(adj)(3), 4).Field(1) & "*3*20261212", l(2))
        Assert.Equal("DXE*0*1", l(6))
        ' The 894 batch holds no supplier adjustment to answer, so the run returns 1.
        Assert.Equal(1, G84AckMaker.Main.Main(New String() {TempFile(Batch), IO.Path.GetTempFileName}))
    End Sub

    <Fact>
    Public Sub SelteZaWritesFixedWidthRecords()
        Dim outf As String = IO.Path.GetTempFileName, logf As String = IO.Path.GetTempFileName
        ' Arguments are input batch, output and log; the two invoices of the batch give seven
        ' fixed-width lines.
        Assert.Equal(0, SelteZa.Main.Main(New String() {TempFile(Batch), outf, logf}))
        Dim l() As String = IO.File.ReadAllLines(outf)
        Assert.Equal(7, l.Length)
        Assert.StartsWith("1042INV1001        D123456789987654321261210          SHIP0120261210PO1001", l(0))
        Assert.StartsWith("20001000012000CA012345678912000012500000012COLA 12OZ           000019901000001000A  02012345678905", l(1))
        Assert.StartsWith("3000018000000300000000050000F  06", l(3))
        Assert.EndsWith("2 Invoices Exported: INV1001, INV1002", IO.File.ReadAllLines(logf)(0))
        ' With no arguments the exit code is 2, apart from the 1 used for a failed export.
        Assert.Equal(2, SelteZa.Main.Main(New String() {}))
        ' An invoice that cannot be written is logged and fails the run; the others are written.
        Assert.Equal(1, SelteZa.Main.Main(New String() {TempFile(Batch.Replace("G83*1*2*CA", "G83*1*99999999999999999999*CA")), outf, logf}))
        Assert.Equal(4, IO.File.ReadAllLines(outf).Length)
        Assert.Contains("Could not Export Invoice: INV1002", IO.File.ReadAllText(logf))
    End Sub

    <Fact>
    Public Sub HexToTextNamesControlCharacters()
        Using f As New HexToText.FrmMain
            ' TxtHex and TxtOut are non-public instance properties, reached through reflection;
            ' setting Text is enough to make TxtOut change, with no button press.
            Dim p = Function(n As String) CType(GetType(HexToText.FrmMain).GetProperty(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f, Nothing), Windows.Forms.TextBox)
            p("TxtHex").Text = "02,41,5B,0D,0A,1FF"
            ' Traced: 02 gives [STX], 41 gives A, 5B gives [[] so a literal bracket is marked too,
            ' 0D and 0A give [CR][LF], and 1FF, too wide for a byte, comes back as [1FF].
            Assert.Equal("[STX]A[[][CR][LF][1FF]", p("TxtOut").Text)
        End Using
    End Sub

    <Fact>
    Public Sub InstallerCommitCreatesInstallFolder()
        ' Neither the random folder nor its two subfolders exist yet, so Host.Main must create the
        ' whole path.
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName, "StoreDEXApp", "sub")
        VistaInstallerHost.Host.Main(New String() {d})
        Assert.True(IO.Directory.Exists(d))
    End Sub

    <Fact>
    Public Sub CrcAndSignature()
        ' "123456789" gives the fixed value BB3D, formatted as four upper-case hex digits.
        Assert.Equal("BB3D", CRC.Cal("123456789").ToString("X4"))
        Assert.NotEqual("BB3D", CRC.GenerateSignature("123456789", &H1234))
        ' Even empty text yields a four-character signature.
        Assert.Equal(4, CRC.GenerateSignature("", &H1234).Length)
    End Sub

    <Fact>
    Public Sub FieldsPastTheEndAndNumbers()
        ' Fields split at "*" with the segment name as field 0, so field 4 is empty and field 5 is
        ' "x"; field 3 "CA" starts at offset 9, after the nine characters of "G83*1*12*".
        Dim l As New DexLine("G83*1*12*CA**x", 3)
        Assert.Equal("G83", l.SegmentName)
        ' A field past the end reads as an empty string, not an error.
        Assert.Equal("", l.Field(9))
        Assert.Equal(12, l.FieldAsInteger(2).Value)
        Assert.False(l.FieldAsDouble(4).HasValue)
        Assert.False(l.FieldAsInteger(5).HasValue)
        Assert.Equal(9, l.FieldStart(3))
        Assert.Equal(2, l.FieldLength(3))
        ' LF, CR and CRLF each end a line, and the final terminator leaves no empty last element.
        Assert.Equal(New String() {"A", "B", "C"}, DexLine.SplitDexTextLines("A" & vbLf & "B" & vbCr & "C" & vbCrLf))
    End Sub

    <Fact>
    Public Sub DexDates()
        Assert.Equal(New Date(2026, 12, 10), DexDate.ToDateTime("20261210").Value)
        ' A six-digit YYMMDD date is read too, with 26 taken as 2026.
        Assert.Equal(New Date(2026, 12, 10), DexDate.ToDateTime("261210").Value)
        ' An impossible month 13 and empty text both give no value rather than throwing.
        Assert.False(DexDate.ToDateTime("20261310").HasValue)
        Assert.False(DexDate.ToDateTime("").HasValue)
    End Sub

    <Fact>
    Public Sub G72AmountsPerUnit()
        ' WriteAdj writes a charge per unit into the first nine characters, with four implied
        ' decimals: 0.10 becomes 000001000.
        Dim m As New SelteZa.Main
        Dim adj = Function(g72 As String, qty As Double)
                      Dim sb As New Text.StringBuilder
                      m.WriteAdj(sb, New DexLine(g72, 1), qty)
                      Return sb.ToString.Substring(0, 9)
                  End Function
        ' Traced: 60 cents in field 8 over 6 units is 0.10; 0.10 times 12 over 12 is 0.10; the
        ' bare rate 0.25 ignores quantity; 5 percent of 12 over 12 is 0.05; quantity 0 gives zero
        ' instead of dividing.
        Assert.Equal("000001000", adj("G72*A*02******60", 6))
        Assert.Equal("000001000", adj("G72*A*02***0.10*12*CA", 12))
        Assert.Equal("000002500", adj("G72*A*02***0.25", 12))
        Assert.Equal("000000500", adj("G72*A*02*******5*12", 12))
        Assert.Equal("000000000", adj("G72*A*02******60", 0))
    End Sub

    <Fact>
    Public Sub RecordsFromTextFileAndFolder()
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(IO.Path.Combine(d, "sub"))
        IO.File.WriteAllText(IO.Path.Combine(d, "sub", "a.894"), Batch)
        ' b.894 is cut just before the first set's SE, leaving one set that never closes.
        IO.File.WriteAllText(IO.Path.Combine(d, "b.894"), Batch.Substring(0, Batch.IndexOf("SE*15")))
        ' Given a folder, CreateDexRecords also reads subfolders; here b.894's one broken set
        ' comes first, then a.894's two sets, for three records.
        Dim r As List(Of BaseDexRecord) = BaseDexRecord.CreateDexRecords(d)
        Assert.Equal(3, r.Count)
        Assert.Equal(BaseDexRecord.ErrorCodeType.MissingSE, r(0).ErrorCode)
        Assert.Equal(BaseDexRecord.ErrorCodeType.None, r(1).ErrorCode)
        ' The same call also takes raw DEX text instead of a path.
        Dim inv As Dex894Record = Assert.IsType(Of Dex894Record)(BaseDexRecord.CreateDexRecords(Batch)(0))
        Assert.Equal("INV1001", inv.RecNum)
        Assert.Equal(New Date(2026, 12, 10), inv.Date)
        ' G72 and G22 lines are looked up by item; an item with no G72 gives an empty list, not
        ' Nothing.
        Assert.Equal("G72*A*02******60", inv.ItemLevelG72Lines(2)(0).Text)
        Assert.Equal("349", inv.G22Line(2).Field(2))
        Assert.Equal("G72*F*06******500", inv.RecordLevelG72Lines.Single.Text)
        Assert.Empty(inv.ItemLevelG72Lines(3))
    End Sub

End Class
