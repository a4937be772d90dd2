Namespace SimpleDex

    ''' <summary>
    ''' One transaction set, ST through SE.
    ''' </summary>
    Public Class BaseDexRecord

        ''' <summary>
        ''' Check sets one code at most. MissingSE returns before G85 is looked at, so a set without
        ''' SE never reports MissingG85 or CRCError.
        ''' </summary>
        Public Enum ErrorCodeType
            None = 0
            MissingSE = 1
            MissingG85 = 2
            ''' <summary>G85 does not match CRC.Cal of the set.</summary>
            CRCError = 9
        End Enum

        ''' <summary>
        ''' The lines run from ST through SE. When SE is missing, they run up to the next ST or the
        ''' end of the text.
        ''' </summary>
        Private ReadOnly m_lines As List(Of DexLine)
        Private ReadOnly m_commid As String
        Private ReadOnly m_file As String
        Private m_error As ErrorCodeType = ErrorCodeType.None

        Protected Sub New(ByVal lines As List(Of DexLine), ByVal commid As String, ByVal file As String)
            m_lines = lines
            m_commid = commid
            m_file = file
            ' The error code is settled here, once. Lines or a G85 that change later do not update
            ' ErrorCode.
            Check()
        End Sub

        ''' <summary>
        ''' s is a file, a folder (every file in it, subfolders too) or else DEX text itself.
        ''' </summary>
        Public Shared Function CreateDexRecords(ByVal s As String) As List(Of BaseDexRecord)
            Dim r As New List(Of BaseDexRecord)
            Dim files As List(Of String) = ListFiles(s)
            If files Is Nothing Then
                ' When s is not a path, it is parsed as DEX text, and the sets get an empty
                ' FileName.
                r.AddRange(Parse(s, String.Empty))
            Else
                For Each f As String In files
                    ' Shared for writing too: 013 holds its answer file open in the session folder.
                    Using rd As New IO.StreamReader(New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                        ' Each file is parsed on its own, so a DXS comm id in one file never
                        ' carries into the next.
                        r.AddRange(Parse(rd.ReadToEnd, f))
                    End Using
                Next
            End If
            Return r
        End Function

        ''' <summary>
        ''' The files that s names, sorted; Nothing when s is neither a file nor a folder.
        ''' </summary>
        Friend Shared Function ListFiles(ByVal s As String) As List(Of String)
            If IO.File.Exists(s) Then Return New List(Of String)(New String() {s})
            If Not IO.Directory.Exists(s) Then Return Nothing
            ' The ordinal sort gives a fixed order across runs and machines. Uppercase comes
            ' before lowercase, so B.dex precedes a.dex.
            Dim l As New List(Of String)(IO.Directory.GetFiles(s, "*", IO.SearchOption.AllDirectories))
            l.Sort(StringComparer.Ordinal)
            Return l
        End Function

        Private Shared Function Parse(ByVal text As String, ByVal file As String) As List(Of BaseDexRecord)
            Dim r As New List(Of BaseDexRecord)
            ' The comm id is taken from the most recent DXS line and given to every set that
            ' follows it. Sets before any DXS get an empty string.
            Dim commid As String = String.Empty
            Dim cur As List(Of DexLine) = Nothing
            Dim n As Integer = 0
            For Each t As String In DexLine.SplitDexTextLines(text)
                n += 1
                Dim l As New DexLine(t, n)
                Select Case l.SegmentName
                    Case "DXS"
                        commid = l.Field(1)
                    Case "ST"
                        ' A second ST while a set is still open closes that set without its SE, so
                        ' it gets MissingSE.
                        If cur IsNot Nothing Then r.Add(Create(cur, commid, file))
                        cur = New List(Of DexLine)
                End Select
                ' The ST line itself is added here, after the Select has opened cur. Lines outside
                ' any set, such as DXS, DXE or stray lines, are dropped.
                If cur IsNot Nothing Then
                    cur.Add(l)
                    If l.SegmentName = "SE" Then
                        r.Add(Create(cur, commid, file))
                        cur = Nothing
                    End If
                End If
            Next
            ' A set still open at the end of the text is kept, and it reports MissingSE.
            If cur IsNot Nothing Then r.Add(Create(cur, commid, file))
            Return r
        End Function

        Private Shared Function Create(ByVal lines As List(Of DexLine), ByVal commid As String, ByVal file As String) As BaseDexRecord
            ' Field 1 of the ST line is the set id. For example, ST*894*0001 becomes a
            ' Dex894Record, while any other id stays a BaseDexRecord.
            If lines(0).Field(1) = "894" Then Return New Dex894Record(lines, commid, file)
            Return New BaseDexRecord(lines, commid, file)
        End Function

        Private Sub Check()
            If Segment("SE") Is Nothing Then
                m_error = ErrorCodeType.MissingSE
                Return
            End If
            Dim g85 As DexLine = Segment("G85")
            If g85 Is Nothing Then
                m_error = ErrorCodeType.MissingG85
            ElseIf Not String.Equals(g85.Field(1), CheckValue(), StringComparison.OrdinalIgnoreCase) Then
                m_error = ErrorCodeType.CRCError
            End If
        End Sub

        ''' <summary>
        ''' CRC.Cal of the lines from ST to the one before G85, each with its CRLF, as four hex
        ''' digits.
        ''' </summary>
        Friend Function CheckValue() As String
            ' For example, the lines ST*895*0001, G87*R and G85*… feed the text ST*895*0001, CRLF,
            ' G87*R, CRLF into CRC.Cal. X4 then pads the result to four uppercase hex digits.
            Dim sb As New Text.StringBuilder
            For Each l As DexLine In m_lines
                ' G85 and the lines after it, SE included, are left out of the checked text.
                If l.SegmentName = "G85" Then Exit For
                sb.Append(l.Text).Append(vbCrLf)
            Next
            Return CRC.Cal(sb.ToString).ToString("X4")
        End Function

        ''' <summary>
        ''' The first line of the segment, or Nothing.
        ''' </summary>
        Friend Function Segment(ByVal name As String) As DexLine
            For Each l As DexLine In m_lines
                ' When a segment repeats, only its first occurrence is found.
                If l.SegmentName = name Then Return l
            Next
            Return Nothing
        End Function

        Friend ReadOnly Property Lines() As List(Of DexLine)
            Get
                Return m_lines
            End Get
        End Property

        ''' <summary>
        ''' The comm id of the DXS the set came under.
        ''' </summary>
        Friend ReadOnly Property CommID() As String
            Get
                Return m_commid
            End Get
        End Property

        Friend ReadOnly Property FileName() As String
            Get
                Return m_file
            End Get
        End Property

        Private ReadOnly Property Head() As DexLine
            Get
                ' An 894 keeps its header in G82, and every other set keeps it in G87. That is why
                ' RecNum, IsCredit and FixedDate read different field numbers depending on SetID.
                If SetID = "894" Then Return Segment("G82")
                Return Segment("G87")
            End Get
        End Property

        Public ReadOnly Property SetID() As String
            Get
                Return m_lines(0).Field(1)
            End Get
        End Property

        ''' <summary>
        ''' The ST control number.
        ''' </summary>
        Public ReadOnly Property Sequence() As Integer
            Get
                ' A missing or non-numeric control number gives 0, not an error.
                Return m_lines(0).FieldAsInteger(2).GetValueOrDefault
            End Get
        End Property

        Public ReadOnly Property RecNum() As String
            Get
                Dim h As DexLine = Head
                If h Is Nothing Then Return String.Empty
                ' For example, G82*C*12345 gives 12345 for an 894, while a G87 gives its field 3.
                Return h.Field(If(SetID = "894", 2, 3))
            End Get
        End Property

        Public ReadOnly Property IsCredit() As Boolean
            Get
                Dim h As DexLine = Head
                ' The credit flag is field 1 of G82 for an 894 and field 2 of G87 otherwise. It is
                ' false when there is no header.
                Return h IsNot Nothing AndAlso h.Field(If(SetID = "894", 1, 2)) = "C"
            End Get
        End Property

        ''' <summary>
        ''' An 895 sent by the receiver: its G87 initiator is R.
        ''' </summary>
        Public ReadOnly Property IsReceiver() As Boolean
            Get
                Return SetID = "895" AndAlso Head IsNot Nothing AndAlso Head.Field(1) = "R"
            End Get
        End Property

        Public ReadOnly Property FixedDate() As Date?
            Get
                Dim h As DexLine = Head
                If h Is Nothing Then Return Nothing
                ' An 894 takes the date from G82 field 7, and other sets take it from G87 field 6.
                Return DexDate.ToDateTime(h.Field(If(SetID = "894", 7, 6)))
            End Get
        End Property

        Public ReadOnly Property [Date]() As Date
            Get
                ' Date.MinValue stands for a set whose FixedDate has no value, such as one without
                ' a header segment.
                Return FixedDate.GetValueOrDefault(Date.MinValue)
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                ' The text is rebuilt with a CRLF after every line, the last one included,
                ' whatever line breaks the source used.
                Dim sb As New Text.StringBuilder
                For Each l As DexLine In m_lines
                    sb.Append(l.Text).Append(vbCrLf)
                Next
                Return sb.ToString
            End Get
        End Property

        Public ReadOnly Property ErrorCode() As ErrorCodeType
            Get
                Return m_error
            End Get
        End Property

    End Class

End Namespace
