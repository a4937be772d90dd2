' Supplies sortable, read-only binding lists of files and of DEX records for data-bound controls.
' Each list keeps its unsorted source items in a private inner BindingList. ReloadCore rebuilds
' the visible contents from that source, either in source order or in the order of the current
' comparer. Sort requests from a bound control arrive through ApplySortCore. It asks the
' FileComparer or RecordComparer factory for a comparer matching the property name and direction,
' and a Nothing comparer means unsorted. Until Set supplies items, both lists stay empty.
Imports System.ComponentModel
Imports System.Collections
Imports System.Collections.Generic

Imports StoreDEX.SimpleDex

''' <summary>
''' Row item pairing a path with the name shown for it; both values are fixed at construction.
''' </summary>
Public Class ListFile
    Private m_fullName As String
    Private m_name As String
    Public Sub New(ByVal fullName As String)
        m_fullName = fullName
        ' IO.Path.GetFileName can throw for strings it rejects as paths. Any exception makes the
        ' whole input the display name, so such a string still yields an item.
        Try
            m_name = IO.Path.GetFileName(fullName)
        Catch ex As Exception
            m_name = fullName
        End Try
    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return Me.m_name
        End Get
    End Property
    Public ReadOnly Property FullName() As String
        Get
            Return Me.m_fullName
        End Get
    End Property

End Class

''' <summary>
''' Base of the ListFile comparers. Besides comparing, each instance remembers the property and
''' direction it was built for, so FileList can report them back through SortPropertyCore and
''' SortDirectionCore.
''' </summary>
Public MustInherit Class FileComparer
    Implements IComparer(Of ListFile)
    Private m_prop As PropertyDescriptor
    Private m_direction As ListSortDirection

    Public MustOverride Overloads Function Compare(ByVal x As ListFile, ByVal y As ListFile) As Integer Implements IComparer(Of ListFile).Compare
    Protected Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        m_prop = prop
        m_direction = direction
    End Sub

    Public ReadOnly Property SortProperty() As PropertyDescriptor
        Get
            Return Me.m_prop
        End Get
    End Property

    Public ReadOnly Property SortDirection() As ListSortDirection
        Get
            Return Me.m_direction
        End Get
    End Property

    ''' <summary>
    ''' Picks a concrete comparer by the property's Name, with one class per property and direction,
    ''' so no direction test is made at compare time. Any name other than Name or FullName returns
    ''' Nothing, which FileList treats as unsorted. prop must not be Nothing, because its Name is
    ''' read first.
    ''' </summary>
    Public Shared Function CreateComparer(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection) As FileComparer
        Select Case prop.Name
            Case "Name"
                If direction = ListSortDirection.Ascending Then
                    Return New NameComparer(prop, direction)
                Else
                    Return New NameDescComparer(prop, direction)
                End If
            Case "FullName"
                If direction = ListSortDirection.Ascending Then
                    Return New FullNameComparer(prop, direction)
                Else
                    Return New FullNameDescComparer(prop, direction)
                End If
        End Select
        Return Nothing
    End Function

    Public NotInheritable Class NameComparer : Inherits FileComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As ListFile, ByVal y As ListFile) As Integer
            ' The third argument True makes the comparison culture-aware and case-insensitive, so
            ' "a.txt" and "A.TXT" compare as 0.
            Return String.Compare(x.Name, y.Name, True)
        End Function
    End Class
    Public NotInheritable Class NameDescComparer : Inherits FileComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As ListFile, ByVal y As ListFile) As Integer
            ' Descending order comes from swapping the arguments instead of negating the result;
            ' the same pattern is used by every Desc comparer below.
            Return String.Compare(y.Name, x.Name, True)
        End Function
    End Class
    Public NotInheritable Class FullNameComparer : Inherits FileComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As ListFile, ByVal y As ListFile) As Integer
            ' Orders by the whole path text, so files group by folder before name.
            Return String.Compare(x.FullName, y.FullName, True)
        End Function
    End Class
    Public NotInheritable Class FullNameDescComparer : Inherits FileComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As ListFile, ByVal y As ListFile) As Integer
            Return String.Compare(y.FullName, x.FullName, True)
        End Function
    End Class
End Class


''' <summary>
''' Data-bound list of ListFile that a bound control can only view and sort; it starts out sorted by
''' Name ascending.
''' </summary>
Public Class FileList : Inherits BindingList(Of ListFile)
    ''' <summary>
    ''' Unsorted source items, replaced wholesale by Set. It is declared WithEvents so a Reset on it
    ''' triggers a rebuild.
    ''' </summary>
    Private WithEvents m_core As BindingList(Of ListFile)
    ''' <summary>
    ''' Active comparer; IsSortedCore and the reported sort property and direction are all derived
    ''' from it.
    ''' </summary>
    Private m_comp As FileComparer

    Public Sub New()
        ' Looks up the Name descriptor of ListFile to build the default ascending name comparer,
        ' so the first Set already shows names in order.
        Me.m_comp = FileComparer.CreateComparer(TypeDescriptor.GetProperties(GetType(ListFile))("Name"), ListSortDirection.Ascending)
        ' A bound grid cannot add, remove or edit rows; contents change only through Set and
        ' sorting.
        Me.AllowNew = False
        Me.AllowRemove = False
        Me.AllowEdit = False
    End Sub

    ''' <summary>
    ''' Builds a new source with one ListFile per string, in the given order and keeping duplicates,
    ''' then rebuilds the view once. Each Add raises ItemAdded, not Reset, so the handler does not
    ''' rebuild per item.
    ''' </summary>
    Public Sub [Set](ByVal l As List(Of String))
        m_core = New BindingList(Of ListFile)
        Dim o As String
        For Each o In l
            Me.m_core.Add(New ListFile(o))
        Next
        Me.ReloadCore()
    End Sub
    ''' <summary>
    ''' Only a Reset of the source triggers a full rebuild; other source changes are not mirrored
    ''' into the view.
    ''' </summary>
    Private Sub core_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles m_core.ListChanged
        If e.ListChangedType = ListChangedType.Reset Then
            Me.ReloadCore()
        End If
    End Sub

    ''' <summary>
    ''' Clears the visible items, orders a copy of the source in a temporary list, then inserts that
    ''' copy item by item. Each InsertItem raises an ItemAdded notification to bound controls. If
    ''' Set has not been called, the list is just left empty.
    ''' </summary>
    Private Sub ReloadCore()
        Me.Clear()
        If m_core IsNot Nothing Then
            Dim l As New List(Of ListFile)
            Dim o As ListFile
            If Me.IsSortedCore Then
                For Each o In m_core
                    ' Insertion sort by binary search. List.BinarySearch returns the index of an
                    ' equal item when one exists, otherwise the bitwise complement of the
                    ' insertion point.
                    Dim i As Integer = l.BinarySearch(o, Me.m_comp)
                    ' Xor -1 flips every bit, undoing the complement. For an empty list
                    ' BinarySearch returns -1, and -1 Xor -1 = 0, so the first item goes at index
                    ' 0; a result of -3 becomes 2. When an equal item is found, the new one goes
                    ' at that index, so equal keys need not keep source order.
                    If i < 0 Then i = i Xor -1
                    l.Insert(i, o)
                Next
            Else
                For Each o In m_core
                    l.Add(o)
                Next
            End If

            For i As Integer = 0 To l.Count - 1
                Me.InsertItem(i, l(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Advertises sorting, so bound controls such as a grid column header call ApplySort.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' An unrecognized property yields a Nothing comparer, so the list is rebuilt in source order
    ''' and reports itself unsorted.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        Me.m_comp = FileComparer.CreateComparer(prop, direction)
        Me.ReloadCore()
    End Sub

    ''' <summary>
    ''' Drops the comparer and restores source order.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        Me.m_comp = Nothing
        Me.ReloadCore()
    End Sub

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return Me.m_comp IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the base default when no comparer is active.
    ''' </summary>
    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            If Me.m_comp IsNot Nothing Then Return Me.m_comp.SortDirection
            Return MyBase.SortDirectionCore
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            If Me.m_comp IsNot Nothing Then Return Me.m_comp.SortProperty
            Return MyBase.SortPropertyCore
        End Get
    End Property
End Class

''' <summary>
''' Counterpart of FileComparer for BaseDexRecord items, with one concrete comparer per sortable
''' column and direction.
''' </summary>
Public MustInherit Class RecordComparer
    Implements IComparer(Of BaseDexRecord)
    Private m_prop As PropertyDescriptor
    Private m_direction As ListSortDirection

    Public MustOverride Overloads Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer Implements IComparer(Of BaseDexRecord).Compare
    Protected Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        m_prop = prop
        m_direction = direction
    End Sub

    Public ReadOnly Property SortProperty() As PropertyDescriptor
        Get
            Return Me.m_prop
        End Get
    End Property

    Public ReadOnly Property SortDirection() As ListSortDirection
        Get
            Return Me.m_direction
        End Get
    End Property

    ''' <summary>
    ''' Recognizes RecNum, IsCredit, IsReceiver, Date, SetID, Sequence and Text. Any other name
    ''' returns Nothing, which RecordList treats as unsorted, and prop must not be Nothing.
    ''' </summary>
    Public Shared Function CreateComparer(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection) As RecordComparer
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
            Case "IsReceiver"
                If direction = ListSortDirection.Ascending Then
                    Return New IsReceiverComparer(prop, direction)
                Else
                    Return New IsReceiverDescComparer(prop, direction)
                End If
            Case "Date"
                If direction = ListSortDirection.Ascending Then
                    Return New DateComparer(prop, direction)
                Else
                    Return New DateDescComparer(prop, direction)
                End If
            Case "SetID"
                If direction = ListSortDirection.Ascending Then
                    Return New SetIDComparer(prop, direction)
                Else
                    Return New SetIDDescComparer(prop, direction)
                End If
            Case "Sequence"
                If direction = ListSortDirection.Ascending Then
                    Return New SequenceComparer(prop, direction)
                Else
                    Return New SequenceDescComparer(prop, direction)
                End If
            Case "Text"
                If direction = ListSortDirection.Ascending Then
                    Return New TextComparer(prop, direction)
                Else
                    Return New TextDescComparer(prop, direction)
                End If
        End Select
        Return Nothing
    End Function

    Public NotInheritable Class RecNumComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' RecNum is compared as text ignoring case, so the order follows characters rather
            ' than numeric value: "10" sorts before "9".
            Return String.Compare(x.RecNum, y.RecNum, True)
        End Function
    End Class
    Public NotInheritable Class RecNumDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return String.Compare(y.RecNum, x.RecNum, True)
        End Function
    End Class
    Public NotInheritable Class IsCreditComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' Uses the member's own CompareTo, so the order is whatever that type defines.
            Return x.IsCredit.CompareTo(y.IsCredit)
        End Function
    End Class
    Public NotInheritable Class IsCreditDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return y.IsCredit.CompareTo(x.IsCredit)
        End Function
    End Class
    Public NotInheritable Class IsReceiverComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return x.IsReceiver.CompareTo(y.IsReceiver)
        End Function
    End Class
    Public NotInheritable Class IsReceiverDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return y.IsReceiver.CompareTo(x.IsReceiver)
        End Function
    End Class
    Public NotInheritable Class DateComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' Date.Compare puts earlier dates first; the descending variant swaps the operands.
            Return Date.Compare(x.Date, y.Date)
        End Function
    End Class
    Public NotInheritable Class DateDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return Date.Compare(y.Date, x.Date)
        End Function
    End Class
    Public NotInheritable Class SetIDComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' Case-insensitive text comparison, as for RecNum.
            Return String.Compare(x.SetID, y.SetID, True)
        End Function
    End Class
    Public NotInheritable Class SetIDDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return String.Compare(y.SetID, x.SetID, True)
        End Function
    End Class
    Public NotInheritable Class SequenceComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' Sequence is ordered through its own CompareTo, not as text.
            Return x.Sequence.CompareTo(y.Sequence)
        End Function
    End Class
    Public NotInheritable Class SequenceDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return y.Sequence.CompareTo(x.Sequence)
        End Function
    End Class
    Public NotInheritable Class TextComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            ' Case-insensitive, culture-aware comparison of the record text.
            Return String.Compare(x.Text, y.Text, True)
        End Function
    End Class
    Public NotInheritable Class TextDescComparer : Inherits RecordComparer
        Friend Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            MyBase.New(prop, direction)
        End Sub

        Overloads Overrides Function Compare(ByVal x As BaseDexRecord, ByVal y As BaseDexRecord) As Integer
            Return String.Compare(y.Text, x.Text, True)
        End Function
    End Class
End Class

''' <summary>
''' Uses the same rebuild-and-sort scheme as FileList. It starts with no comparer, though, so
''' records appear in source order until a sort is applied.
''' </summary>
Public Class RecordList : Inherits BindingList(Of BaseDexRecord)
    Private WithEvents m_core As BindingList(Of BaseDexRecord)
    ''' <summary>
    ''' Nothing means unsorted; it is set only through ApplySortCore and cleared by RemoveSortCore.
    ''' </summary>
    Private m_comp As RecordComparer = Nothing

    Public Sub New()
        Me.AllowNew = False
        Me.AllowRemove = False
        Me.AllowEdit = False
    End Sub

    ''' <summary>
    ''' Copies the record references into a fresh source list, so later changes to the argument list
    ''' do not reach the view. The records themselves are shared, not copied.
    ''' </summary>
    Public Sub [Set](ByVal l As List(Of BaseDexRecord))
        m_core = New BindingList(Of BaseDexRecord)
        Dim o As BaseDexRecord
        For Each o In l
            Me.m_core.Add(o)
        Next
        Me.ReloadCore()
    End Sub
    ''' <summary>
    ''' As in FileList, only a Reset of the source causes a rebuild.
    ''' </summary>
    Private Sub core_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles m_core.ListChanged
        If e.ListChangedType = ListChangedType.Reset Then
            Me.ReloadCore()
        End If
    End Sub

    Private Sub ReloadCore()
        Me.Clear()
        If m_core IsNot Nothing Then
            Dim l As New List(Of BaseDexRecord)
            Dim o As BaseDexRecord
            If Me.IsSortedCore Then
                For Each o In m_core
                    ' Same binary-search insertion as in FileList. With columns holding few
                    ' distinct values, such as IsCredit, many records compare equal, and each one
                    ' lands at whichever equal index the search finds.
                    Dim i As Integer = l.BinarySearch(o, Me.m_comp)
                    If i < 0 Then i = i Xor -1
                    l.Insert(i, o)
                Next
            Else
                For Each o In m_core
                    l.Add(o)
                Next
            End If

            ' Rows are pushed one at a time so each raises its own ItemAdded notification after
            ' the Reset from Clear.
            For i As Integer = 0 To l.Count - 1
                Me.InsertItem(i, l(i))
            Next
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Each call builds a fresh comparer and a full rebuild, so re-sorting costs a pass over all
    ''' records.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        Me.m_comp = RecordComparer.CreateComparer(prop, direction)
        Me.ReloadCore()
    End Sub

    Protected Overrides Sub RemoveSortCore()
        Me.m_comp = Nothing
        Me.ReloadCore()
    End Sub

    ''' <summary>
    ''' Sorted exactly when a comparer exists, which also governs the branch taken in ReloadCore.
    ''' </summary>
    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return Me.m_comp IsNot Nothing
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            If Me.m_comp IsNot Nothing Then Return Me.m_comp.SortDirection
            Return MyBase.SortDirectionCore
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the base default when no comparer is active.
    ''' </summary>
    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            If Me.m_comp IsNot Nothing Then Return Me.m_comp.SortProperty
            Return MyBase.SortPropertyCore
        End Get
    End Property
End Class
