''' <summary>
''' The ASCII control characters by name, as the parts show them.
''' </summary>
Public Enum ControlChars As Integer
    NUL = 0
    SOH = 1
    STX = 2
    ETX = 3
    EOT = 4
    ENQ = 5
    ACK = 6
    BEL = 7
    BS = 8
    HT = 9
    LF = 10
    VT = 11
    FF = 12
    CR = 13
    SO = 14
    SI = 15
    DLE = 16
    DC1 = 17
    DC2 = 18
    DC3 = 19
    DC4 = 20
    NAK = 21
    SYN = 22
    ETB = 23
    CAN = 24
    EM = 25
    [SUB] = 26
    ESC = 27
    FS = 28
    GS = 29
    RS = 30
    US = 31
    DEL = 127
End Enum

''' <summary>
''' The DEX/UCS version this library reads and writes.
''' </summary>
Public NotInheritable Class DexVersion
    Private ReadOnly m_text As String

    Private Sub New(ByVal text As String)
        m_text = text
    End Sub

    Public Shared ReadOnly [Default] As New DexVersion("004010UCS")

    Public Overrides Function ToString() As String
        Return m_text
    End Function
End Class

Public NotInheritable Class DexDate
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads a DEX date, CCYYMMDD or YYMMDD; Nothing when the text is not a date.
    ''' </summary>
    Public Shared Function ToDateTime(ByVal s As String) As Date?
        Dim d As Date
        If Date.TryParseExact(s, New String() {"yyyyMMdd", "yyMMdd"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
            Return d
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' CRC-16 (polynomial A001, reflected) of a string's ASCII bytes, used for the G85 integrity
''' check and, started at a key, for the G86 signature.
''' </summary>
Public NotInheritable Class CRC
    Private Sub New()
    End Sub

    Public Shared Function Cal(ByVal s As String) As Integer
        Return Cal(s, 0)
    End Function

    Public Shared Function GenerateSignature(ByVal data As String, ByVal key As Integer) As String
        Return Cal(data, key).ToString("X4")
    End Function

    Private Shared Function Cal(ByVal s As String, ByVal start As Integer) As Integer
        Dim c As Integer = start And &HFFFF
        For Each b As Byte In Text.Encoding.ASCII.GetBytes(s)
            c = c Xor b
            For i As Integer = 1 To 8
                If (c And 1) <> 0 Then
                    c = (c >> 1) Xor &HA001
                Else
                    c >>= 1
                End If
            Next
        Next
        Return c
    End Function
End Class
