''' <summary>
''' The log grid's list: a BindingList that the grid can sort by a column header click.
''' </summary>
Public Class SortableBindingList(Of T)
    Inherits System.ComponentModel.BindingList(Of T)

    Private sortProperty As System.ComponentModel.PropertyDescriptor
    Private sortDirection As System.ComponentModel.ListSortDirection
    Private sorted As Boolean

    ''' <summary>
    ''' The given list is wrapped as the inner store. ApplySortCore casts that store to List(Of T),
    ''' so only a List(Of T) can be sorted; any other IList throws InvalidCastException there.
    ''' </summary>
    Public Sub New(list As IList(Of T))
        MyBase.New(list)
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return sorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore As System.ComponentModel.PropertyDescriptor
        Get
            Return sortProperty
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore As System.ComponentModel.ListSortDirection
        Get
            Return sortDirection
        End Get
    End Property

    ''' <summary>
    ''' Sorts in place: LINQ builds an ordered copy by the column's value, then the inner list is
    ''' refilled from it. OrderBy is stable, so rows with equal values keep their previous order.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(prop As System.ComponentModel.PropertyDescriptor, direction As System.ComponentModel.ListSortDirection)
        Dim items = DirectCast(Me.Items, List(Of T))
        Dim ordered = If(direction = System.ComponentModel.ListSortDirection.Ascending,
                         items.OrderBy(Function(x) prop.GetValue(x)).ToList(),
                         items.OrderByDescending(Function(x) prop.GetValue(x)).ToList())
        items.Clear()
        items.AddRange(ordered)
        sortProperty = prop
        sortDirection = direction
        sorted = True
        ' Clear and AddRange act on the inner list and raise no change events, so a Reset with
        ' index -1 makes the bound grid redraw every row.
        OnListChanged(New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1))
    End Sub

    ''' <summary>
    ''' Only the flag is cleared; the rows keep their sorted order.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        sorted = False
    End Sub
End Class
