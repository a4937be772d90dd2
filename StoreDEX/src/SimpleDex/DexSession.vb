Namespace SimpleDex

    ''' <summary>
    ''' The sets of a file or folder, with one DexInvoiceHeader per 894 invoice.
    ''' </summary>
    Public Class DexSession

        ''' <summary>
        ''' The columns of an export, in order.
        ''' </summary>
        Private Shared ReadOnly ExportFields() As String = {"RecNum", "Index", "UPC", "Description", "Qty", "UOM", "Cost", "Pack"}

        ''' <summary>
        ''' Both exports write numbers with the invariant culture and CreateDexAdjustment parses
        ''' them the same way, so a quantity of 12.5 is always "12.5" and never "12,5", whatever the
        ''' machine's culture.
        ''' </summary>
        Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        Private ReadOnly m_path As String
        Private ReadOnly m_files As List(Of String)
        Private ReadOnly m_records As List(Of BaseDexRecord)
        Private ReadOnly m_invoices As New List(Of DexInvoiceHeader)

        ''' <summary>
        ''' An empty session.
        ''' </summary>
        Public Sub New()
            m_path = String.Empty
            m_files = New List(Of String)
            m_records = New List(Of BaseDexRecord)
        End Sub

        ''' <summary>
        ''' path is a file or a folder (every file in it, subfolders too).
        ''' </summary>
        Public Sub New(ByVal path As String)
            m_path = path
            m_files = BaseDexRecord.ListFiles(path)
            ' A missing file list becomes an empty list, so Files and FileCount still work.
            If m_files Is Nothing Then m_files = New List(Of String)
            m_records = BaseDexRecord.CreateDexRecords(path)
            For Each r As BaseDexRecord In m_records
                If TypeOf r Is Dex894Record Then
                    Dim num As String = r.RecNum
                    ' The 895 answers are searched across every record of the session, not only
                    ' the 894's own file. FindAll runs at once, so num is always the current
                    ' invoice's number. Invoices keep the order of m_records, and both exports and
                    ' the 895 numbering follow that order.
                    m_invoices.Add(New DexInvoiceHeader(DirectCast(r, Dex894Record), m_records.FindAll(Function(a) a.SetID = "895" AndAlso a.RecNum = num)))
                End If
            Next
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return m_path
            End Get
        End Property

        Public ReadOnly Property Files() As List(Of String)
            Get
                Return m_files
            End Get
        End Property

        Public ReadOnly Property FileCount() As Integer
            Get
                Return m_files.Count
            End Get
        End Property

        Public ReadOnly Property Records() As List(Of BaseDexRecord)
            Get
                Return m_records
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                Return m_records.Count
            End Get
        End Property

        Public ReadOnly Property Invoices() As List(Of DexInvoiceHeader)
            Get
                Return m_invoices
            End Get
        End Property

        Public ReadOnly Property InvoiceCount() As Integer
            Get
                Return m_invoices.Count
            End Get
        End Property

        ''' <summary>
        ''' The invoice numbers, comma separated.
        ''' </summary>
        Public ReadOnly Property InvoiceList() As String
            Get
                ' An invoice number that occurs in several 894 sets appears once for each of them.
                Return String.Join(", ", m_invoices.ConvertAll(Function(i) i.RecNum).ToArray)
            End Get
        End Property

        Private Shared Function Values(ByVal l As DexInvoiceLine) As String()
            ' The order must match ExportFields. ReadExport and CreateDexAdjustment match the two
            ' by position and read v(1), v(4) and v(6) as Index, Qty and Cost.
            Return New String() {l.RecNum, l.Index.ToString(Invariant), l.UPC, l.Description, l.Qty.ToString(Invariant), l.UOM, l.Cost.ToString(Invariant), l.Pack.ToString(Invariant)}
        End Function

        ''' <summary>
        ''' Writes every invoice line as a Line element of an Invoices document, then closes the
        ''' writer.
        ''' </summary>
        Public Sub ExportXmlFile(ByVal writer As IO.TextWriter)
            Dim root As New XElement("Invoices")
            For Each i As DexInvoiceHeader In m_invoices
                For Each l As DexInvoiceLine In i.Lines
                    Dim e As New XElement("Line")
                    Dim v() As String = Values(l)
                    For f As Integer = 0 To ExportFields.Length - 1
                        e.Add(New XElement(ExportFields(f), v(f)))
                    Next
                    root.Add(e)
                Next
            Next
            Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing), root)
            ' The writer is closed after saving, so the caller cannot write to it afterwards.
            doc.Save(writer)
            writer.Close()
        End Sub

        ''' <summary>
        ''' Writes a header row and one tab-separated row per invoice line, then closes the writer.
        ''' </summary>
        Public Sub ExportTabFile(ByVal writer As IO.TextWriter)
            ' ReadExport always drops the first row, so this header row must stay first.
            writer.Write(String.Join(vbTab, ExportFields) & vbCrLf)
            For Each i As DexInvoiceHeader In m_invoices
                For Each l As DexInvoiceLine In i.Lines
                    writer.Write(String.Join(vbTab, Values(l)) & vbCrLf)
                Next
            Next
            writer.Close()
        End Sub

        ''' <summary>
        ''' The rows of an export made by ExportXmlFile or ExportTabFile, fields in ExportFields order.
        ''' </summary>
        Private Shared Function ReadExport(ByVal text As String) As List(Of String())
            Dim r As New List(Of String())
            ' Only text that starts with the XML declaration, ignoring leading whitespace, is
            ' parsed as XML. Anything else is read as tab-separated rows.
            If text.TrimStart.StartsWith("<?xml") Then
                For Each e As XElement In XDocument.Parse(text.TrimStart).Root.Elements("Line")
                    Dim v(ExportFields.Length - 1) As String
                    For f As Integer = 0 To ExportFields.Length - 1
                        Dim x As XElement = e.Element(ExportFields(f))
                        ' A missing element becomes an empty string. For Index, Qty or Cost, that
                        ' empty value fails TryParse, so CreateDexAdjustment skips the row.
                        If x Is Nothing Then v(f) = String.Empty Else v(f) = x.Value
                    Next
                    r.Add(v)
                Next
            Else
                Dim rows() As String = DexLine.SplitDexTextLines(text)
                ' The first row is the header.
                For n As Integer = 1 To rows.Length - 1
                    ' Blank rows are dropped here. A row with fewer than eight tab fields is still
                    ' kept, and the length check in CreateDexAdjustment skips it.
                    If rows(n).Trim.Length > 0 Then r.Add(rows(n).Split(CChar(vbTab)))
                Next
            End If
            Return r
        End Function

        ''' <summary>
        ''' Writes to writer one 895 set per invoice whose quantities or costs the export text
        ''' changes, in a DXS/DXE batch; False, with the reason in result, when nothing changed.
        ''' </summary>
        Public Function CreateDexAdjustment(ByVal text As String, ByVal writer As IO.TextWriter, ByRef result As String, ByVal log As Action(Of String)) As Boolean
            Dim rows As List(Of String())
            Try
                ' Malformed XML makes ReadExport throw. The exception is reported through result,
                ' and nothing is written.
                rows = ReadExport(text)
            Catch ex As Exception
                result = "Could not read the export: " & ex.Message
                Return False
            End Try

            ' The changed lines of each invoice, with their new quantity and cost.
            Dim changes As New Dictionary(Of DexInvoiceHeader, Dictionary(Of Integer, Double()))
            For Each v As String() In rows
                Dim qty, cost As Double
                Dim idx As Integer
                If v.Length < ExportFields.Length OrElse Not Integer.TryParse(v(1), Globalization.NumberStyles.Integer, Invariant, idx) _
                  OrElse Not Double.TryParse(v(4), Globalization.NumberStyles.Float, Invariant, qty) _
                  OrElse Not Double.TryParse(v(6), Globalization.NumberStyles.Float, Invariant, cost) Then
                    log("Row Skipped: " & String.Join(" ", v))
                    Continue For
                End If
                Dim num As String = v(0)
                ' Find returns the first invoice with the number, so rows for a repeated number
                ' always go to its first 894.
                Dim inv As DexInvoiceHeader = m_invoices.Find(Function(i) i.RecNum = num)
                If inv Is Nothing Then
                    log("Invoice " & num & " Not Found")
                    Continue For
                End If
                Dim line As DexInvoiceLine = inv.Lines.Find(Function(l) l.Index = idx)
                If line Is Nothing Then
                    log("Invoice " & num & " Line " & idx & " Not Found")
                    Continue For
                End If
                ' Only rows that differ from the invoice are kept. A later row for the same line
                ' index overwrites an earlier one. For example, Qty 12 in the invoice and 10 in
                ' the row records {10, cost} under that index.
                If line.Qty <> qty OrElse line.Cost <> cost Then
                    If Not changes.ContainsKey(inv) Then changes.Add(inv, New Dictionary(Of Integer, Double()))
                    changes(inv)(idx) = New Double() {qty, cost}
                End If
            Next

            ' When nothing changed, the writer has not been touched.
            If changes.Count = 0 Then
                result = "No Changes Found"
                Return False
            End If

            Dim sb As New Text.StringBuilder
            sb.Append("DXS*" & DexSettings.Value.CommID & "*DX*" & DexVersion.Default.ToString & "*0" & vbCrLf)
            Dim n As Integer = 0
            ' The loop walks m_invoices rather than changes, so sets come out in session order and
            ' their control numbers follow it.
            For Each inv As DexInvoiceHeader In m_invoices
                If Not changes.ContainsKey(inv) Then Continue For
                n += 1
                ' For example, the third changed invoice gets "0003", which both its ST and its SE
                ' carry.
                Dim ctl As String = n.ToString("0000")
                Dim t As New Text.StringBuilder
                t.Append("ST*895*" & ctl & vbCrLf)
                ' The adjustment number is one past the highest seen: an invoice never adjusted
                ' (LastAdj 0) gets 1. The check value comes from the latest 895 set, or from the
                ' invoice's own G85 when there is none.
                t.Append(String.Join("*", New String() {"G87", "R", inv.DCFlag, inv.RecNum, inv.LastCheckValue, (inv.LastAdj + 1).ToString, Now.ToString("yyyyMMdd")}) & vbCrLf)
                ' As 006 and 014 do, the signature covers the ST and G87 lines.
                Dim sig As String = CRC.GenerateSignature(t.ToString, &H1234)
                ' segs starts at 2 for ST and G87, and each G89 adds one.
                Dim segs As Integer = 2
                Dim totqty As Double = 0
                Dim totamt As Double = 0
                For Each l As DexInvoiceLine In inv.Lines
                    Dim qty As Double = l.Qty
                    Dim cost As Double = l.Cost
                    ' Unchanged lines still count toward the totals with their own values, so G84
                    ' covers the whole invoice. For example, with 12×2.00 and 5×1.00 and the first
                    ' line changed to 10, totqty is 15 and totamt is 25.00.
                    If changes(inv).ContainsKey(l.Index) Then
                        qty = changes(inv)(l.Index)(0)
                        cost = changes(inv)(l.Index)(1)
                        ' Only changed lines get a G89. The item UPC is written in the fifth
                        ' field, and the three empty fields keep cost and pack at their positions.
                        t.Append(String.Join("*", New String() {"G89", l.Index.ToString, qty.ToString(Invariant), l.UOM, l.UPC04, "", "", "", cost.ToString(Invariant), l.Pack.ToString}) & vbCrLf)
                        segs += 1
                    End If
                    totqty += qty
                    totamt += qty * cost
                Next
                ' The amount is written in whole cents, rounded: 25.00 becomes 2500, giving
                ' G84*15*2500.
                t.Append("G84*" & totqty.ToString(Invariant) & "*" & CLng(Math.Round(totamt * 100)).ToString & vbCrLf)
                t.Append("G86*" & sig & vbCrLf)
                ' This check value covers all of the set's text so far, ST through G86, written as
                ' four hex digits.
                t.Append("G85*" & CRC.Cal(t.ToString).ToString("X4") & vbCrLf)
                ' The count adds G84, G86, G85 and SE. With one G89, segs is 3, so SE*7 counts ST,
                ' G87, G89, G84, G86, G85 and SE.
                t.Append("SE*" & (segs + 4).ToString & "*" & ctl & vbCrLf)
                sb.Append(t.ToString)
                log("Invoice " & inv.RecNum & " Adjusted, Adjustment " & (inv.LastAdj + 1).ToString)
            Next
            ' The trailer carries the number of 895 sets written.
            sb.Append("DXE*0*" & n.ToString & vbCrLf)
            writer.Write(sb.ToString)
            ' The writer is flushed but not closed here, unlike in the two exports, so the caller
            ' still owns it.
            writer.Flush()
            result = n.ToString & " Invoices Adjusted"
            Return True
        End Function

    End Class

End Namespace
