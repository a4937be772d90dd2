' Keeps a sortable, read-only view of invoice headers for data binding. InvoiceList holds every
' header in a private BindingList and rebuilds its own visible items from it whenever the data is
' replaced or a sort is applied or removed. InvoiceComparer.CreateComparer maps a bound property
' name and a direction to a dedicated comparer subclass. The list uses that comparer to place each
' header by binary search into an ordered copy. The current comparer is the only sort state: when
' it is Nothing, the view keeps the order in which headers were supplied.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel

Imports StoreDEX.SimpleDex

''' <summary>
''' Base for header comparers. It remembers the property descriptor and direction it was created
''' for, so the list can report them back as its sort property and sort direction. Each concrete
''' subclass hard-codes one column and one direction.
''' </summary>
Public MustInherit Class InvoiceComparer
    Implements System.Collections.Generic.IComparer(Of DexInvoiceHeader)

    Private m_prop As PropertyDescriptor
    Private m_direction As ListSortDirection

    ''' <summary>
    ''' Subclasses supply the ordering. Descending variants get their order by swapping x and y
    ''' rather than by negating a result.
    ''' </summary>
    Public MustOverride Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer Implements System.Collections.Generic.IComparer(Of DexInvoiceHeader).Compare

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
    ''' Chooses a comparer by the descriptor's Name, so prop must not be Nothing. For example, Name
    ''' "Date" with Descending yields DateDescComparer, which puts the latest date first.
    ''' </summary>
    Public Shared Function CreateComparer(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection) As InvoiceComparer
        Select Case prop.Name
            Case "RecNum"
                If direction = ListSortDirection.Ascending Then
                    Return New RecNumComparer(prop, direction)
                Else
                    Return New RecNumDescComparer(prop, direction)
                End If
            Case "IsCredit"
                If direction = ListSortDirection.Ascending Then
                    Return New IsCreditComparer(prop, direction)
                Else
                    Return New IsCreditDescComparer(prop, direction)
                End If
            Case "Date"
                If direction = ListSortDirection.Ascending Then
                    Return New DateComparer(prop, direction)
                Else
                    Return New DateDescComparer(prop, direction)
                End If
            Case "StatusText"
                If direction = ListSortDirection.Ascending Then
                    Return New StatusComparer(prop, direction)
                Else
                    Return New StatusDescComparer(prop, direction)
                End If
            Case "LastAdj"
                If direction = ListSortDirection.Ascending Then
                    Return New LastAdjComparer(prop, direction)
                Else
                    Return New LastAdjDescComparer(prop, direction)
                End If
            Case "LastCheckValue"
                If direction = ListSortDirection.Ascending Then
                    Return New LastCheckValueComparer(prop, direction)
                Else
                    Return New LastCheckValueDescComparer(prop, direction)
                End If
            ' Any other column yields Nothing. ApplySortCore stores that value, so IsSortedCore
            ' becomes False and the list falls back to supply order instead of raising an error.
            Case Else
                Return Nothing
        End Select
    End Function

    Public NotInheritable Class RecNumComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            ' The comparison ignores case, so "a1" and "A1" compare equal. A Nothing RecNum sorts
            ' ahead of any string.
            Return String.Compare(x.RecNum, y.RecNum, True)
        End Function

    End Class

    Public NotInheritable Class RecNumDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return String.Compare(y.RecNum, x.RecNum, True)
        End Function

    End Class

    Public NotInheritable Class IsCreditComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return x.IsCredit.CompareTo(y.IsCredit)
        End Function

    End Class

    Public NotInheritable Class IsCreditDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return y.IsCredit.CompareTo(x.IsCredit)
        End Function

    End Class

    Public NotInheritable Class DateComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            ' The ascending variant puts earlier dates first.
            Return Date.Compare(x.Date, y.Date)
        End Function

    End Class

    Public NotInheritable Class DateDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return Date.Compare(y.Date, x.Date)
        End Function

    End Class

    Public NotInheritable Class StatusComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            ' The StatusText column is ordered by the Status value itself, so the result follows
            ' Status and not the alphabetical order of the text shown.
            Return x.Status.CompareTo(y.Status)
        End Function

    End Class

    Public NotInheritable Class StatusDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return y.Status.CompareTo(x.Status)
        End Function

    End Class

    Public NotInheritable Class LastAdjComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return x.LastAdj.CompareTo(y.LastAdj)
        End Function

    End Class

    Public NotInheritable Class LastAdjDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return y.LastAdj.CompareTo(x.LastAdj)
        End Function

    End Class


    Public NotInheritable Class LastCheckValueComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            ' Follows the same case-insensitive string rule as RecNum.
            Return String.Compare(x.LastCheckValue, y.LastCheckValue, True)
        End Function

    End Class

    Public NotInheritable Class LastCheckValueDescComparer
        Inherits InvoiceComparer

        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Public Overloads Overrides Function Compare(ByVal x As DexInvoiceHeader, ByVal y As DexInvoiceHeader) As Integer
            Return String.Compare(y.LastCheckValue, x.LastCheckValue, True)
        End Function

    End Class
End Class

''' <summary>
''' Bindable header list whose visible items are always a rebuilt copy of m_core, ordered by m_comp
''' when a comparer is set.
''' </summary>
Public Class InvoiceList
    Inherits BindingList(Of DexInvoiceHeader)

    ''' <summary>
    ''' Holds the full set of headers behind the view. Because it is declared WithEvents, assigning
    ''' a new instance in Set moves the ListChanged handler to that instance.
    ''' </summary>
    Private WithEvents m_core As BindingList(Of DexInvoiceHeader)
    ''' <summary>
    ''' The field initializer gives a new list a RecNum ascending sort before any column is chosen,
    ''' so data appears ordered by RecNum after the first Set.
    ''' </summary>
    Private m_comp As InvoiceComparer = InvoiceComparer.CreateComparer(TypeDescriptor.GetProperties(GetType(DexInvoiceHeader))("RecNum"), ListSortDirection.Ascending)

    ''' <summary>
    ''' The Allow flags stop bound controls from adding, removing or editing rows. Contents change
    ''' only through Set and ReloadCore.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AllowNew = False
        AllowRemove = False
        AllowEdit = False
    End Sub

    ''' <summary>
    ''' Replaces the whole data set. Headers are copied into a fresh core list, so later adds or
    ''' removes on l do not reach the view. l must not be Nothing, because it is enumerated
    ''' directly.
    ''' </summary>
    Public Sub [Set](ByVal l As List(Of DexInvoiceHeader))
        m_core = New BindingList(Of DexInvoiceHeader)
        For Each i As DexInvoiceHeader In l
            m_core.Add(i)
        Next
        ReloadCore()
    End Sub

    ''' <summary>
    ''' Only a Reset on the core triggers a rebuild. The ItemAdded events raised while Set fills the
    ''' core are ignored here, which is why Set calls ReloadCore itself once at the end.
    ''' </summary>
    Private Sub core_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles m_core.ListChanged
        Select Case e.ListChangedType
            Case ListChangedType.Reset
                ReloadCore()
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the visible items from m_core. Clearing first discards the previous view. With no
    ''' core yet, before the first Set, the list simply stays empty.
    ''' </summary>
    Private Sub ReloadCore()
        Me.Clear()

        If m_core IsNot Nothing Then
            Dim l As New List(Of DexInvoiceHeader)

            ' Sorted mode builds the ordered list by insertion. Each header goes in at the
            ' position binary search reports, so l stays ordered after every step.
            If IsSortedCore Then
                For Each i As DexInvoiceHeader In m_core
                    Dim idx As Integer = l.BinarySearch(i, m_comp)
                    ' BinarySearch returns the bitwise complement of the insertion point when no
                    ' equal item exists, and Xor -1 undoes it. For example, a miss before index 2
                    ' returns -3, and -3 Xor -1 gives 2. On a hit the item goes in at the matched
                    ' position, so among equal keys the final order need not follow m_core.
                    If idx < 0 Then idx = idx Xor -1
                    l.Insert(idx, i)
                Next
            Else
                For Each i As DexInvoiceHeader In m_core
                    l.Add(i)
                Next
            End If

            ' Items are copied in order with InsertItem. It raises one ItemAdded notification per
            ' header, after the Reset raised by Clear.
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
    ''' Reached through IBindingList.ApplySort, for example from a bound grid's column click. It
    ''' replaces the comparer and rebuilds the whole view rather than reordering in place.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal prop As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        m_comp = InvoiceComparer.CreateComparer(prop, direction)
        ReloadCore()
    End Sub

    ''' <summary>
    ''' Dropping the comparer is what marks the list as unsorted. The rebuild then restores the
    ''' order the headers had in m_core.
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
    ''' Both sort getters read the stored comparer, so they report exactly what CreateComparer was
    ''' given. When the list is unsorted they defer to the base defaults.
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
