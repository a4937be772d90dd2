''' <summary>
''' Turns hex typed into TxtHex into readable text in TxtOut, rebuilding the output on every edit.
''' Each run of hex digits is read as one byte. Named control codes, literal brackets and runs too
''' large for a byte are shown inside brackets. BtDone closes the form.
''' </summary>
Public Class FrmMain
    Private Sub BtDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtDone.Click
        Me.Close()
    End Sub

    Private Sub Bracket(ByVal [out] As System.Text.StringBuilder, ByVal value As String)
        [out].Append("[")
        [out].Append(value)
        [out].Append("]")
    End Sub

    Private Sub TxtHex_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtHex.TextChanged
        Dim sb As New System.Text.StringBuilder
        ' Any non-hex character separates runs, so "41 42" gives two bytes but "4142" is a single
        ' run.
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(TxtHex.Text, _
                                                                            "[A-F0-9]+", _
                                                                            System.Text.RegularExpressions.RegexOptions.Compiled Or _
                                                                            System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim c As Byte
            ' A run above FF fails here, so "4142" is shown as "[4142]".
            If Byte.TryParse(m.Value, _
                             System.Globalization.NumberStyles.AllowHexSpecifier, Nothing, c) Then
                Dim i As Integer = c
                If [Enum].IsDefined(GetType(StoreDEX.ControlChars), i) Then
                    Bracket(sb, CType(i, StoreDEX.ControlChars).ToString)
                Else
                    Dim ch = Chr(i)
                    ' Brackets are themselves bracketed so they can't be mistaken for a bracketed
                    ' name. For example, "5B" yields "[[]".
                    If ch = "["c OrElse ch = "]"c Then Bracket(sb, ch) Else sb.Append(ch)
                End If
            Else
                Bracket(sb, m.Value)
            End If
        Next
        TxtOut.Text = sb.ToString
    End Sub
End Class
