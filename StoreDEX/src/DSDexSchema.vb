''' <summary>
''' Tests DEX text against the UCS 4010 segment table: each line's elements, then each set's
''' SE count and control number, its G85 check, and the DXE set count.
''' </summary>
Public NotInheritable Class DSDexSchema
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One line per segment: the id, then per element "type min-max M|O", joined by '*'.
    ''' Types: N whole number, R decimal number, DT date CCYYMMDD, ID code (letters, digits),
    ''' AN any text. M marks a mandatory element.
    ''' </summary>
    Private Shared ReadOnly Table() As String = { _
        "DXS*AN 1-10 M*ID 2-2 M*AN 1-12 M*N 1-5 M", _
        "DXE*N 1-5 M*N 1-6 M", _
        "ST*ID 3-3 M*AN 4-9 M", _
        "SE*N 1-10 M*AN 4-9 M", _
        "G82*ID 1-1 M*AN 1-22 M*AN 9-13 M*AN 1-20 M*AN 9-13 M*AN 1-20 M*DT 8-8 M*AN 1-22 O*AN 1-22 O", _
        "LS*AN 1-6 M", _
        "LE*AN 1-6 M", _
        "G83*N 1-6 M*R 1-10 M*ID 2-2 M*AN 12-12 O*ID 2-2 O*AN 1-48 O*AN 12-12 O*R 1-17 O*N 1-6 O*AN 1-80 O", _
        "G22*ID 2-2 O*N 1-9 M*N 1-4 O", _
        "G72*ID 1-3 M*ID 2-2 M*AN 1-16 O*AN 1-16 O*R 1-9 O*R 1-10 O*ID 2-2 O*N 1-15 O*R 1-6 O*R 1-9 O", _
        "G84*R 1-10 M*N 1-10 M", _
        "G86*AN 1-80 M", _
        "G85*ID 4-4 M", _
        "G87*ID 1-1 M*ID 1-1 M*AN 1-22 M*ID 4-4 M*N 1-6 M*DT 8-8 O", _
        "G89*N 1-6 M*R 1-10 M*ID 2-2 M*AN 12-12 O*ID 2-2 O*AN 1-48 O*AN 12-12 O*R 1-17 O*N 1-6 O"}

    ''' <summary>
    ''' Each segment's elements from the table, element 1 at index 0: type, min, max, M|O.
    ''' </summary>
    Private Shared ReadOnly m_segs As Dictionary(Of String, String()()) = LoadTable()

    Private Shared m_total As Integer

    Public Shared Event SegmentTested(ByVal line As DexLine)
    Public Shared Event ErrorFound(ByVal err As DexSchemaError)
    Public Shared Event ScanField(ByVal line As DexLine, ByVal field As Integer)

    Private Shared Function LoadTable() As Dictionary(Of String, String()())
        Dim d As New Dictionary(Of String, String()())
        For Each s As String In Table
            Dim f() As String = s.Split("*"c)
            Dim els(f.Length - 2)() As String
            For i As Integer = 1 To f.Length - 1
                els(i - 1) = f(i).Replace("-", " ").Split(" "c)
            Next
            d.Add(f(0), els)
        Next
        Return d
    End Function

    ''' <summary>
    ''' Number of lines in the file being tested.
    ''' </summary>
    Public Shared ReadOnly Property TotalFileSegs() As Integer
        Get
            Return m_total
        End Get
    End Property

    Public Shared Sub OnErrorFound(ByVal err As DexSchemaError)
        RaiseEvent ErrorFound(err)
    End Sub

    Private Shared Sub Fault(ByVal dl As DexLine, ByVal i As Integer, ByVal msg As String)
        OnErrorFound(New DexSchemaError(dl.LineNumber, dl.FieldStart(i), dl.FieldLength(i), msg, DexSchemaError.Kinds.Error))
    End Sub

    Private Shared Sub SegmentFault(ByVal dl As DexLine, ByVal msg As String)
        OnErrorFound(New DexSchemaError(dl.LineNumber, 0, dl.Text.Length, msg, DexSchemaError.Kinds.Error))
    End Sub

    ''' <summary>
    ''' Tests every line read from reader and raises the events as it goes. Returns the version
    ''' the DXS names ("" when there is no DXS).
    ''' </summary>
    Public Shared Function TestDexFile(ByVal reader As IO.TextReader) As String
        Dim ver As String = String.Empty
        Dim sl() As String = DexLine.SplitDexTextLines(reader.ReadToEnd)
        m_total = sl.Length

        Dim st As DexLine = Nothing
        Dim cnt As Integer = 0
        Dim sets As Integer = 0
        Dim sb As New Text.StringBuilder
        Dim dl As DexLine = Nothing

        For n As Integer = 1 To sl.Length
            dl = New DexLine(sl(n - 1), n)
            TestLine(dl)

            Select Case dl.SegmentName
                Case "DXS"
                    If ver.Length = 0 Then ver = dl.Field(3)
                Case "ST"
                    If st IsNot Nothing Then SegmentFault(dl, "Set " & st.Field(2) & " has no SE")
                    st = dl
                    cnt = 0
                    sb.Length = 0
                Case "DXE"
                    If st IsNot Nothing Then SegmentFault(dl, "Set " & st.Field(2) & " has no SE")
                    st = Nothing
                    If dl.FieldAsInteger(2).GetValueOrDefault(-1) <> sets Then Fault(dl, 2, "DXE-02: " & sets & " sets counted, DXE says '" & dl.Field(2) & "'")
            End Select

            If st IsNot Nothing Then
                cnt += 1
                Select Case dl.SegmentName
                    Case "G85"
                        ' The check covers ST through the line before G85, each with its CRLF.
                        Dim cv As String = CRC.Cal(sb.ToString).ToString("X4")
                        If Not String.Equals(dl.Field(1), cv, StringComparison.OrdinalIgnoreCase) Then
                            Fault(dl, 1, "G85-01: integrity check '" & dl.Field(1) & "' does not match '" & cv & "'")
                        End If
                    Case "SE"
                        If dl.FieldAsInteger(1).GetValueOrDefault(-1) <> cnt Then Fault(dl, 1, "SE-01: " & cnt & " segments counted, SE says '" & dl.Field(1) & "'")
                        If dl.Field(2) <> st.Field(2) Then Fault(dl, 2, "SE-02: control number '" & dl.Field(2) & "' does not match ST '" & st.Field(2) & "'")
                        st = Nothing
                        sets += 1
                    Case Else
                        sb.Append(dl.Text).Append(vbCrLf)
                End Select
            ElseIf dl.SegmentName = "SE" Then
                SegmentFault(dl, "SE without ST")
            End If

            RaiseEvent SegmentTested(dl)
        Next

        If st IsNot Nothing Then SegmentFault(dl, "Set " & st.Field(2) & " has no SE")
        Return ver
    End Function

    ''' <summary>
    ''' Tests one line against its table entry: known segment, element count, mandatory
    ''' elements, length and type. ScanField is raised once per line, so big files stay quick.
    ''' </summary>
    Private Shared Sub TestLine(ByVal dl As DexLine)
        RaiseEvent ScanField(dl, 0)
        Dim els()() As String = Nothing
        If Not m_segs.TryGetValue(dl.SegmentName, els) Then
            SegmentFault(dl, "Unknown segment '" & dl.SegmentName & "'")
            Return
        End If

        If dl.FieldCount - 1 > els.Length Then
            Dim p As Integer = dl.FieldStart(els.Length + 1)
            OnErrorFound(New DexSchemaError(dl.LineNumber, p, dl.Text.Length - p, _
                dl.SegmentName & ": " & (dl.FieldCount - 1) & " elements, at most " & els.Length, DexSchemaError.Kinds.Error))
        End If

        For i As Integer = 1 To els.Length
            Dim v As String = dl.Field(i)
            Dim el() As String = els(i - 1)
            Dim id As String = dl.SegmentName & "-" & i.ToString("00") & ": "
            If v.Length = 0 Then
                If el(3) = "M" Then Fault(dl, i, id & "mandatory element missing")
                Continue For
            End If
            If v.Length < CInt(el(1)) OrElse v.Length > CInt(el(2)) Then
                Fault(dl, i, id & "length " & v.Length & " not within " & el(1) & "-" & el(2))
            ElseIf Not TypeMatches(el(0), v) Then
                Fault(dl, i, id & "'" & v & "' is not of type " & el(0))
            End If
        Next
    End Sub

    Private Shared Function TypeMatches(ByVal t As String, ByVal v As String) As Boolean
        Select Case t
            Case "N"
                Return Text.RegularExpressions.Regex.IsMatch(v, "^-?[0-9]+$")
            Case "R"
                Return Text.RegularExpressions.Regex.IsMatch(v, "^-?([0-9]+\.?[0-9]*|\.[0-9]+)$")
            Case "DT"
                Return DexDate.ToDateTime(v).HasValue
            Case "ID"
                Return Text.RegularExpressions.Regex.IsMatch(v, "^[A-Za-z0-9]+$")
        End Select
        Return True
    End Function

    ''' <summary>
    ''' One error the test found: where it stands (line, and start and length in the line) and
    ''' what it is.
    ''' </summary>
    Public Class DexSchemaError
        Public Enum Kinds
            [Error]
            Warning
        End Enum

        Private ReadOnly m_line As Integer
        Private ReadOnly m_start As Integer
        Private ReadOnly m_length As Integer
        Private ReadOnly m_msg As String
        Private ReadOnly m_kind As Kinds

        Public Sub New(ByVal line As Integer, ByVal start As Integer, ByVal length As Integer, ByVal msg As String, ByVal kind As Kinds)
            m_line = line
            m_start = start
            m_length = length
            m_msg = msg
            m_kind = kind
        End Sub

        Public ReadOnly Property Line() As Integer
            Get
                Return m_line
            End Get
        End Property

        Public ReadOnly Property Start() As Integer
            Get
                Return m_start
            End Get
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return m_length
            End Get
        End Property

        Public ReadOnly Property Msg() As String
            Get
                Return m_msg
            End Get
        End Property

        Public ReadOnly Property Kind() As Kinds
            Get
                Return m_kind
            End Get
        End Property
    End Class

End Class
