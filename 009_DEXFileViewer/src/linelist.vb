' Keeps a sortable, read-only view of invoice lines for data binding, restricted to the lines of
' one record number. LineList flattens the lines of every header in an InvoiceList into a private
' core list. It rebuilds its visible items whenever the data, the record-number filter or the sort
' changes. LineComparer.CreateComparer maps a bound property name and direction to a dedicated
' comparer, and each line that passes the filter is placed by binary search into an ordered copy.
' With no comparer, the view keeps core order, which is the order the InvoiceList exposed when Set
' was called.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel

Imports StoreDEX.SimpleDex

''' <summary>
''' Base for line comparers. It keeps the descriptor and direction so LineList can report its
''' current sort, while each subclass hard-codes one column and one direction.
''' </summary>
Public MustInherit Class LineComparer
    Implements System.Collections.Generic.IComparer(Of DexInvoiceLine)

    Private m_prop As PropertyDescriptor
    Private m_direction As ListSortDirection

    Public MustOverride Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer Implements System.Collections.Generic.IComparer(Of DexInvoiceLine).Compare

    Protected Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        MyBase.New()
        m_prop = prop
        m_direction = direction
    End Sub

    Public ReadOnly Property SortProperty() As PropertyDescriptor
        Get
            Return m_prop
        End Get
    End Property

    Public ReadOnly Property SortDirection() As ListSortDirection
        Get
            Return m_direction
        End Get
    End Property

    ''' <summary>
    ''' Chooses a comparer by the descriptor's Name, so prop must not be Nothing. For example,
    ''' "Cost" with Ascending yields CostComparer, which puts the lowest cost first. "Cost" with
    ''' Descending yields CostDescComparer, which swaps its arguments.
    ''' </summary>
    Public Shared Function CreateComparer(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection) As LineComparer
        Select Case prop.Name
            Case "Index"
                If direction = ListSortDirection.Ascending Then
                    Return New IndexComparer(prop, direction)
                Else
                    Return New IndexDescComparer(prop, direction)
                End If
            Case "UPC"
                If direction = ListSortDirection.Ascending Then
                    Return New UpcComparer(prop, direction)
                Else
                    Return New UpcDescComparer(prop, direction)
                End If
            Case "Description"
                If direction = ListSortDirection.Ascending Then
                    Return New DescriptionComparer(prop, direction)
                Else
                    Return New DescriptionDescComparer(prop, direction)
                End If
            Case "Qty"
                If direction = ListSortDirection.Ascending Then
                    Return New QtyComparer(prop, direction)
                Else
                    Return New QtyDescComparer(prop, direction)
                End If
            Case "UOM"
                If direction = ListSortDirection.Ascending Then
                    Return New UOMComparer(prop, direction)
                Else
                    Return New UOMDescComparer(prop, direction)
                End If
            Case "Cost"
                If direction = ListSortDirection.Ascending Then
                    Return New CostComparer(prop, direction)
                Else
                    Return New CostDescComparer(prop, direction)
                End If
            Case "Pack"
                If direction = ListSortDirection.Ascending Then
                    Return New PackComparer(prop, direction)
                Else
                    Return New PackDescComparer(prop, direction)
                End If
            ' Unrecognised columns give Nothing, which LineList treats as unsorted. Sorting on
            ' such a column therefore returns the lines to core order.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Orders by Index ascending, which is the ordering LineList starts with.
    ''' </summary>
    Public NotInheritable Class IndexComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return x.Index.CompareTo(y.Index)
        End Function

    End Class

    ''' <summary>
    ''' This descending variant, like those below, reverses the order by passing y before x.
    ''' </summary>
    Public NotInheritable Class IndexDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return y.Index.CompareTo(x.Index)
        End Function

    End Class

    Public NotInheritable Class UpcComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            ' Text columns compare without regard to case, and a Nothing value sorts before any
            ' string.
            Return String.Compare(x.UPC, y.UPC, True)
        End Function

    End Class

    Public NotInheritable Class UpcDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return String.Compare(y.UPC, x.UPC, True)
        End Function

    End Class

    Public NotInheritable Class DescriptionComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return String.Compare(x.Description, y.Description, True)
        End Function

    End Class

    Public NotInheritable Class DescriptionDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return String.Compare(y.Description, x.Description, True)
        End Function

    End Class

    Public NotInheritable Class QtyComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            ' Non-string columns rely on the property type's own CompareTo.
            Return x.Qty.CompareTo(y.Qty)
        End Function

    End Class

    Public NotInheritable Class QtyDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return y.Qty.CompareTo(x.Qty)
        End Function

    End Class

    Public NotInheritable Class UOMComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return String.Compare(x.UOM, y.UOM, True)
        End Function

    End Class

    Public NotInheritable Class UOMDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return String.Compare(y.UOM, x.UOM, True)
        End Function

    End Class

    Public NotInheritable Class CostComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return x.Cost.CompareTo(y.Cost)
        End Function

    End Class

    Public NotInheritable Class CostDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return y.Cost.CompareTo(x.Cost)
        End Function

    End Class

    Public NotInheritable Class PackComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return x.Pack.CompareTo(y.Pack)
        End Function

    End Class

    Public NotInheritable Class PackDescComparer
        Inherits LineComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceLine, ByVal y As DexInvoiceLine) As Integer
            Return y.Pack.CompareTo(x.Pack)
        End Function

    End Class
End Class


''' <summary>
''' Bindable line list whose visible items are rebuilt from m_core. It keeps only lines whose RecNum
''' matches RecNumFilter and orders them by m_comp when a comparer is set.
''' </summary>
Public Class LineList
    Inherits BindingList(Of DexInvoiceLine)

    ''' <summary>
    ''' Holds all lines of all headers. Because it is declared WithEvents, each new instance
    ''' assigned in Set takes over the ListChanged handler.
    ''' </summary>
    Private WithEvents m_core As BindingList(Of DexInvoiceLine)
    ''' <summary>
    ''' Filter value that is compared against each line's RecNum during every rebuild.
    ''' </summary>
    Private m_recnum As String = String.Empty
    ''' <summary>
    ''' Starts sorted by Index ascending, so the first Set shows lines in Index order.
    ''' </summary>
    Private m_comp As LineComparer = LineComparer.CreateComparer(TypeDescriptor.GetProperties(GetType(DexInvoiceLine))("Index"), ListSortDirection.Ascending)

    Public Sub New()
        MyBase.New()
        ' The Allow flags block adding, removing and editing from bound controls. Contents change
        ' only through Set, the filter and sorting.
        AllowNew = False
        AllowRemove = False
        AllowEdit = False
    End Sub

    ''' <summary>
    ''' Takes an InvoiceList rather than a raw list. Enumerating it yields headers in its current
    ''' view order, so with no line sort active the lines appear grouped by header in that order. l
    ''' must not be Nothing.
    ''' </summary>
    Public Sub [Set](ByVal l As InvoiceList)
        m_core = New BindingList(Of DexInvoiceLine)
        For Each i As DexInvoiceHeader In l
            For Each j As DexInvoiceLine In i.Lines
                m_core.Add(j)
            Next
        Next
        ReloadCore()
    End Sub

    ''' <summary>
    ''' Selects which record's lines are shown. Assigning a different value rebuilds the view at
    ''' once.
    ''' </summary>
    Public Property RecNumFilter() As String
        Get
            Return m_recnum
        End Get
        Set(ByVal value As String)
            ' Setting the same value again skips the rebuild, so bound controls are not reset for
            ' nothing.
            If m_recnum <> value Then
                m_recnum = value
                ReloadCore()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only a Reset on the core triggers a rebuild. The ItemAdded events raised while Set fills the
    ''' core are ignored here, and Set rebuilds explicitly instead.
    ''' </summary>
    Private Sub core_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles m_core.ListChanged
        Select Case e.ListChangedType
            Case ListChangedType.Reset
                ReloadCore()
        End Select
    End Sub

    ''' <summary>
    ''' Clears the view and refills it from m_core, and before the first Set the list stays empty.
    ''' Filtering happens before insertion, so binary search only ever sees lines of the selected
    ''' record.
    ''' </summary>
    Private Sub ReloadCore()
        Me.Clear()

        If m_core IsNot Nothing Then
            Dim l As New List(Of DexInvoiceLine)

            If IsSortedCore Then
                For Each i As DexInvoiceLine In m_core
                    ' Uses an exact match with VB's = operator. Lines of other records are left
                    ' out of the view entirely, not merely hidden.
                    If i.RecNum = m_recnum Then
                        Dim idx As Integer = l.BinarySearch(i, m_comp)
                        ' Xor -1 turns BinarySearch's complemented miss result into the insertion
                        ' index. For example, -1 becomes 0 for an empty list. Equal keys land at
                        ' the matched position, so their relative order is not guaranteed.
                        If idx < 0 Then idx = idx Xor -1
                        l.Insert(idx, i)
                    End If
                Next
            Else
                ' Unsorted mode keeps the filtered lines in core order.
                For Each i As DexInvoiceLine In m_core
                    If i.RecNum = m_recnum Then l.Add(i)
                Next
            End If

            ' InsertItem raises one ItemAdded per line, after the Reset raised by Clear.
            For idx As Integer = 0 To l.Count - 1
                Me.InsertItem(idx, l(idx))
            Next
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reached through IBindingList.ApplySort, for example from a grid column click. The new
    ''' comparer drives a full rebuild, which also reapplies the current filter.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal prop As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)

        m_comp = LineComparer.CreateComparer(prop, direction)
        ReloadCore()
    End Sub

    ''' <summary>
    ''' Clearing the comparer marks the list as unsorted. The rebuild returns the filtered lines to
    ''' core order.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        m_comp = Nothing
        ReloadCore()
    End Sub

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return m_comp IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The sort getters report the stored comparer's descriptor and direction. They fall back to
    ''' the base defaults when the list is unsorted.
    ''' </summary>
    Protected Overrides ReadOnly Property SortDirectionCore() As System.ComponentModel.ListSortDirection
        Get
            If m_comp IsNot Nothing Then
                Return m_comp.SortDirection
            Else
                Return MyBase.SortDirectionCore
            End If
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As System.ComponentModel.PropertyDescriptor
        Get
            If m_comp IsNot Nothing Then
                Return m_comp.SortProperty
            Else
                Return MyBase.SortPropertyCore
            End If
        End Get
    End Property

End Class
