Imports System.ComponentModel

''' <summary>
''' A BindingList that the grid can sort by a column's property, through PropertyComparer.
''' </summary>
Public Class SortableBindingList(Of T)
    Inherits BindingList(Of T)

    ''' <summary>
    ''' Created on the first ApplySortCore and then reused, so later sorts only retarget it through
    ''' SetPropertyAndDirection.
    ''' </summary>
    Private comparer As PropertyComparer(Of T)
    Private sortProperty As PropertyDescriptor
    Private sortDirection As ListSortDirection
    Private isSorted As Boolean

    Public Sub New(ByVal list As List(Of T))
        MyBase.New(list)
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return isSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore As PropertyDescriptor
        Get
            Return sortProperty
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore As ListSortDirection
        Get
            Return sortDirection
        End Get
    End Property

    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        If comparer Is Nothing Then
            comparer = New PropertyComparer(Of T)(prop, direction)
        Else
            comparer.SetPropertyAndDirection(prop, direction)
        End If
        ' Items is the List(Of T) that was passed to New, so this cast holds and the sort reorders
        ' the caller's list in place.
        CType(Me.Items, List(Of T)).Sort(comparer)
        sortProperty = prop
        sortDirection = direction
        isSorted = True
        ' A Reset with index -1 makes bound controls reread the whole list, because any item may
        ' have moved.
        Me.OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    Protected Overrides Sub RemoveSortCore()
        ' Only the sort state is cleared: the items keep their sorted order, and sortDirection
        ' keeps its last value.
        isSorted = False
        sortProperty = Nothing
    End Sub
End Class
