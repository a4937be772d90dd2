Namespace SimpleDex

    ''' <summary>
    ''' An 894 invoice: G82, the item loop (G83 with its own G22/G72 lines), invoice G72 lines, G84.
    ''' </summary>
    Public Class Dex894Record
        Inherits BaseDexRecord

        Friend Sub New(ByVal lines As List(Of DexLine), ByVal commid As String, ByVal file As String)
            MyBase.New(lines, commid, file)
        End Sub

        ''' <summary>
        ''' The segments are functions, not properties, so a grid bound to a list of BaseDexRecord
        ''' finds the same properties on an 894 as on any other set.
        ''' </summary>
        Public Function G82() As DexLine
            Return Segment("G82")
        End Function

        Public Function G84() As DexLine
            Return Segment("G84")
        End Function

        Public Function G83Lines() As List(Of DexLine)
            Return Lines.FindAll(Function(l) l.SegmentName = "G83")
        End Function

        ''' <summary>
        ''' The lines after the G83 whose sequence is seq, up to the next G83 or the loop's end.
        ''' </summary>
        Private Function ItemLines(ByVal seq As Integer) As List(Of DexLine)
            Dim r As New List(Of DexLine)
            Dim inside As Boolean = False
            For Each l As DexLine In Lines
                Select Case l.SegmentName
                    Case "G83"
                        If inside Then Exit For
                        inside = l.FieldAsInteger(1).Equals(seq)
                    Case "LE"
                        If inside Then Exit For
                    Case Else
                        If inside Then r.Add(l)
                End Select
            Next
            Return r
        End Function

        Public Function ItemLevelG72Lines(ByVal seq As Integer) As List(Of DexLine)
            Return ItemLines(seq).FindAll(Function(l) l.SegmentName = "G72")
        End Function

        Public Function G22Line(ByVal seq As Integer) As DexLine
            Return ItemLines(seq).Find(Function(l) l.SegmentName = "G22")
        End Function

        ''' <summary>
        ''' The G72 lines outside the LS/LE item loop.
        ''' </summary>
        Public Function RecordLevelG72Lines() As List(Of DexLine)
            Dim r As New List(Of DexLine)
            Dim inloop As Boolean = False
            For Each l As DexLine In Lines
                Select Case l.SegmentName
                    Case "LS" : inloop = True
                    Case "LE" : inloop = False
                    Case "G72" : If Not inloop Then r.Add(l)
                End Select
            Next
            Return r
        End Function

    End Class

End Namespace
