''' <summary>
''' One DEX segment line: the segment id, then its elements joined by '*'.
''' </summary>
Public Class DexLine
    Private ReadOnly m_text As String
    Private ReadOnly m_fields() As String
    Private ReadOnly m_lineNumber As Integer

    Public Sub New(ByVal text As String, ByVal lineNumber As Integer)
        m_text = If(text, String.Empty)
        m_fields = m_text.Split("*"c)
        m_lineNumber = lineNumber
    End Sub

    ''' <summary>
    ''' Splits text at CRLF, LF or CR; a line break at the end gives no empty last line.
    ''' </summary>
    Public Shared Function SplitDexTextLines(ByVal text As String) As String()
        Dim l() As String = If(text, String.Empty).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
        If l.Length > 0 AndAlso l(l.Length - 1).Length = 0 Then ReDim Preserve l(l.Length - 2)
        Return l
    End Function

    Public ReadOnly Property Text() As String
        Get
            Return m_text
        End Get
    End Property

    ''' <summary>
    ''' 1-based line number in its file.
    ''' </summary>
    Public ReadOnly Property LineNumber() As Integer
        Get
            Return m_lineNumber
        End Get
    End Property

    Public ReadOnly Property SegmentName() As String
        Get
            Return m_fields(0)
        End Get
    End Property

    ''' <summary>
    ''' Number of fields, the segment id included.
    ''' </summary>
    Public ReadOnly Property FieldCount() As Integer
        Get
            Return m_fields.Length
        End Get
    End Property

    ''' <summary>
    ''' Field 0 is the segment id; past the end gives "".
    ''' </summary>
    Public Function Field(ByVal i As Integer) As String
        If i < 0 OrElse i >= m_fields.Length Then Return String.Empty
        Return m_fields(i)
    End Function

    Public Function FieldAsInteger(ByVal i As Integer) As Integer?
        Dim v As Integer
        If Integer.TryParse(Field(i), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, v) Then Return v
        Return Nothing
    End Function

    Public Function FieldAsDouble(ByVal i As Integer) As Double?
        Dim v As Double
        If Double.TryParse(Field(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return v
        Return Nothing
    End Function

    ''' <summary>
    ''' Character position of field i in the line; the line's length past the last field.
    ''' </summary>
    Public Function FieldStart(ByVal i As Integer) As Integer
        If i >= m_fields.Length Then Return m_text.Length
        Dim p As Integer = 0
        For j As Integer = 0 To i - 1
            p += m_fields(j).Length + 1
        Next
        Return p
    End Function

    Public Function FieldLength(ByVal i As Integer) As Integer
        Return Field(i).Length
    End Function

    Public Overrides Function ToString() As String
        Return m_text
    End Function
End Class
