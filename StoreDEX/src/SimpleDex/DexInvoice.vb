Namespace SimpleDex

    ''' <summary>
    ''' One 894 invoice of a session: its G82/G84, lines and charges, and what the session's 895
    ''' sets for the same invoice number say about it.
    ''' </summary>
    Public Class DexInvoiceHeader

        ''' <summary>
        ''' Ordered so that sorting by status puts untouched invoices first.
        ''' </summary>
        Public Enum StatusType
            ''' <summary>No 895 set in the session answers the invoice.</summary>
            Open = 0
            ''' <summary>Answered only by 895 sets without G89 lines (plain acknowledgments).</summary>
            Acknowledged = 1
            ''' <summary>At least one 895 set for it carries G89 line changes.</summary>
            Adjusted = 2
        End Enum

        Private ReadOnly m_rec As Dex894Record
        Private ReadOnly m_lines As New List(Of DexInvoiceLine)
        Private ReadOnly m_charges As New List(Of DexInvoiceCharge)
        Private ReadOnly m_status As StatusType = StatusType.Open
        Private ReadOnly m_lastadj As Integer = 0
        Private ReadOnly m_lastcheck As String

        ''' <summary>
        ''' answers are the session's 895 sets with this invoice number.
        ''' </summary>
        Friend Sub New(ByVal rec As Dex894Record, ByVal answers As List(Of BaseDexRecord))
            m_rec = rec
            For Each g83 As DexLine In rec.G83Lines
                Dim seq As Integer = g83.FieldAsInteger(1).GetValueOrDefault
                m_lines.Add(New DexInvoiceLine(RecNum, g83, rec.G22Line(seq), rec.ItemLevelG72Lines(seq)))
            Next
            For Each g72 As DexLine In rec.RecordLevelG72Lines
                m_charges.Add(New DexInvoiceCharge(g72))
            Next
            m_lastcheck = Field(rec.Segment("G85"), 1)
            Dim latest As Integer = -1
            For Each a As BaseDexRecord In answers
                If a.Segment("G89") IsNot Nothing Then
                    m_status = StatusType.Adjusted
                ElseIf m_status = StatusType.Open Then
                    m_status = StatusType.Acknowledged
                End If
                Dim g87 As DexLine = a.Segment("G87")
                Dim adj As Integer = 0
                If g87 IsNot Nothing Then adj = g87.FieldAsInteger(5).GetValueOrDefault
                If adj > m_lastadj Then m_lastadj = adj
                ' The latest set is the one with the highest adjustment number; on a tie the later one.
                If adj >= latest Then
                    latest = adj
                    m_lastcheck = Field(a.Segment("G85"), 1)
                End If
            Next
        End Sub

        Private Shared Function Field(ByVal l As DexLine, ByVal i As Integer) As String
            If l Is Nothing Then Return String.Empty
            Return l.Field(i)
        End Function

        Private Function G82(ByVal i As Integer) As String
            Return Field(m_rec.G82, i)
        End Function

        Public ReadOnly Property RecNum() As String
            Get
                Return G82(2)
            End Get
        End Property

        Public ReadOnly Property DCFlag() As String
            Get
                Return G82(1)
            End Get
        End Property

        Public ReadOnly Property IsCredit() As Boolean
            Get
                Return DCFlag = "C"
            End Get
        End Property

        Public ReadOnly Property [Date]() As Date
            Get
                Return m_rec.Date
            End Get
        End Property

        Public ReadOnly Property StoreDUNS() As String
            Get
                Return G82(3)
            End Get
        End Property

        Public ReadOnly Property ReceiverLocation() As String
            Get
                Return G82(4)
            End Get
        End Property

        Public ReadOnly Property VendorDUNS() As String
            Get
                Return G82(5)
            End Get
        End Property

        Public ReadOnly Property ShippersLocation() As String
            Get
                Return G82(6)
            End Get
        End Property

        Public ReadOnly Property PO() As String
            Get
                Return G82(9)
            End Get
        End Property

        ''' <summary>
        ''' The comm id of the DXS the invoice came under.
        ''' </summary>
        Public ReadOnly Property ShippersComID() As String
            Get
                Return m_rec.CommID
            End Get
        End Property

        Public ReadOnly Property Lines() As List(Of DexInvoiceLine)
            Get
                Return m_lines
            End Get
        End Property

        ''' <summary>
        ''' The invoice-level G72 charges.
        ''' </summary>
        Public ReadOnly Property InvoiceCharges() As List(Of DexInvoiceCharge)
            Get
                Return m_charges
            End Get
        End Property

        Public ReadOnly Property Status() As StatusType
            Get
                Return m_status
            End Get
        End Property

        Public ReadOnly Property StatusText() As String
            Get
                Return m_status.ToString
            End Get
        End Property

        ''' <summary>
        ''' The highest G87 adjustment number among the 895 sets for the invoice, 0 if none.
        ''' </summary>
        Public ReadOnly Property LastAdj() As Integer
            Get
                Return m_lastadj
            End Get
        End Property

        ''' <summary>
        ''' G85 of the latest 895 set for the invoice, or the invoice's own G85 when none.
        ''' </summary>
        Public ReadOnly Property LastCheckValue() As String
            Get
                Return m_lastcheck
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One item of an invoice: its G83, with the G22 and G72 lines that follow it.
    ''' </summary>
    Public Class DexInvoiceLine

        Private ReadOnly m_recnum As String
        Private ReadOnly m_g83 As DexLine
        Private ReadOnly m_g22 As DexLine
        Private ReadOnly m_charges As New List(Of DexInvoiceCharge)

        Friend Sub New(ByVal recnum As String, ByVal g83 As DexLine, ByVal g22 As DexLine, ByVal g72 As List(Of DexLine))
            m_recnum = recnum
            m_g83 = g83
            m_g22 = g22
            For Each l As DexLine In g72
                m_charges.Add(New DexInvoiceCharge(l))
            Next
        End Sub

        Public ReadOnly Property RecNum() As String
            Get
                Return m_recnum
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return m_g83.FieldAsInteger(1).GetValueOrDefault
            End Get
        End Property

        ''' <summary>
        ''' The item UPC, or the case UPC when the item has none.
        ''' </summary>
        Public ReadOnly Property UPC() As String
            Get
                If UPC04.Length > 0 Then Return UPC04
                Return UPC07
            End Get
        End Property

        Public ReadOnly Property UPC04() As String
            Get
                Return m_g83.Field(4)
            End Get
        End Property

        Public ReadOnly Property UPC07() As String
            Get
                Return m_g83.Field(7)
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_g83.Field(10)
            End Get
        End Property

        Public ReadOnly Property Qty() As Double
            Get
                Return m_g83.FieldAsDouble(2).GetValueOrDefault
            End Get
        End Property

        Public ReadOnly Property UOM() As String
            Get
                Return m_g83.Field(3)
            End Get
        End Property

        ''' <summary>
        ''' Unit cost in dollars.
        ''' </summary>
        Public ReadOnly Property Cost() As Double
            Get
                Return m_g83.FieldAsDouble(8).GetValueOrDefault
            End Get
        End Property

        Public ReadOnly Property Pack() As Integer
            Get
                Return m_g83.FieldAsInteger(9).GetValueOrDefault
            End Get
        End Property

        Public ReadOnly Property TotalAmount() As Double
            Get
                Return Qty * Cost
            End Get
        End Property

        ''' <summary>
        ''' G22 retail price in dollars; Nothing without a G22 price.
        ''' </summary>
        Public ReadOnly Property RetailPrice() As Double?
            Get
                If m_g22 Is Nothing Then Return Nothing
                Dim c As Double? = m_g22.FieldAsDouble(2)
                If Not c.HasValue Then Return Nothing
                Return c.Value / 100
            End Get
        End Property

        Public ReadOnly Property RetailMultiple() As Integer?
            Get
                If m_g22 Is Nothing Then Return Nothing
                Return m_g22.FieldAsInteger(3)
            End Get
        End Property

        Public ReadOnly Property InvoiceLineCharges() As List(Of DexInvoiceCharge)
            Get
                Return m_charges
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One G72 allowance or charge; amounts in dollars, signed as given.
    ''' </summary>
    Public Class DexInvoiceCharge

        Private ReadOnly m_g72 As DexLine

        Friend Sub New(ByVal g72 As DexLine)
            m_g72 = g72
        End Sub

        Public ReadOnly Property Code() As String
            Get
                Return m_g72.Field(1)
            End Get
        End Property

        Public ReadOnly Property MethodOfHandling() As String
            Get
                Return m_g72.Field(2)
            End Get
        End Property

        Private Function Has(ByVal i As Integer) As Boolean
            Return m_g72.Field(i).Length > 0
        End Function

        Private Function Num(ByVal i As Integer) As Double
            Return m_g72.FieldAsDouble(i).GetValueOrDefault
        End Function

        ''' <summary>
        ''' The whole charge: the total in cents, else the rate (times its quantity when a quantity
        ''' and UOM are given), else percent of the dollar basis.
        ''' </summary>
        Public ReadOnly Property Amount() As Double
            Get
                If Has(8) Then Return Num(8) / 100
                If Has(5) Then
                    If Not Has(6) OrElse Not Has(7) Then Return Num(5)
                    Return Num(5) * Num(6)
                End If
                If Has(9) AndAlso Has(10) Then Return Num(9) / 100 * Num(10)
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The charge per unit of an item of qty units; a bare rate is already per unit. 0 when
        ''' qty is 0 and the charge would have to be divided.
        ''' </summary>
        Public Function AmountPerQty(ByVal qty As Double) As Double
            If Has(8) Then
                If qty = 0 Then Return 0
                Return Num(8) / 100 / qty
            End If
            If Has(5) Then
                If Not Has(6) OrElse Not Has(7) Then Return Num(5)
                If qty = 0 Then Return 0
                Return Num(5) * Num(6) / qty
            End If
            If Has(9) AndAlso Has(10) AndAlso qty <> 0 Then Return Num(9) / 100 * Num(10) / qty
            Return 0
        End Function

    End Class

End Namespace
