''' <summary>
''' Orders objects of type T by one property, read through a PropertyDescriptor, using the default
''' comparer of that property's type, and flips the sign for descending order. The constructor and
''' SetPropertyAndDirection both set descriptor and direction together. Example: sorting descending
''' with values 2 and 5 multiplies a negative result by -1, so 5 sorts first.
''' </summary>
Public Class PropertyComparer(Of T)
    Implements IComparer(Of T)

    Private comparer As IComparer
    Private propertyDescriptor As System.ComponentModel.PropertyDescriptor
    Private reverse As Integer

    Public Sub New(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        SetPropertyDescriptor([property])
        SetListSortDirection(direction)
    End Sub

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
        Return Me.reverse * Me.comparer.Compare(Me.propertyDescriptor.GetValue(x), Me.propertyDescriptor.GetValue(y))
    End Function

    Private Sub SetPropertyDescriptor(ByVal descriptor As System.ComponentModel.PropertyDescriptor)
        Me.propertyDescriptor = descriptor
        Dim comparerForPropertyType As [Type] =
        GetType(Comparer(Of)).MakeGenericType(descriptor.PropertyType)
        ' Comparer(Of PropertyType).Default is fetched by reflection because the type is only
        ' known at run time. It is cast to the non-generic IComparer so that the boxed values from
        ' GetValue can be passed.
        Me.comparer = CType(comparerForPropertyType.InvokeMember("Default",
                  System.Reflection.BindingFlags.[Static] Or System.Reflection.BindingFlags.[Public] Or System.Reflection.BindingFlags.GetProperty, Nothing, Nothing,
                  Nothing), IComparer)
    End Sub

    Private Sub SetListSortDirection(ByVal direction As System.ComponentModel.ListSortDirection)
        Me.reverse = If(direction = System.ComponentModel.ListSortDirection.Ascending, 1, -1)
    End Sub

    ''' <summary>
    ''' The value comparer follows the new descriptor's property type.
    ''' </summary>
    Public Sub SetPropertyAndDirection(ByVal descriptor As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        SetPropertyDescriptor(descriptor)
        SetListSortDirection(direction)
    End Sub
End Class
