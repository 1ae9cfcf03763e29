' Stand-in for the maker's separate VALSALOR.Tools library: only the members this library calls.

Namespace OrderedPropertyGrid

    ''' <summary>
    ''' The place of a property in a property grid; lower orders come first.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class PropertyOrderAttribute
        Inherits Attribute

        Public ReadOnly Property Order As Integer

        Sub New(order As Integer)
            Me.Order = order
        End Sub
    End Class

    ''' <summary>
    ''' Expandable converter that gives the properties of a value in ascending PropertyOrderAttribute
    ''' order; properties without one come last, in their own order.
    ''' </summary>
    Public Class PropertySorter
        Inherits ExpandableObjectConverter

        Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes() As Attribute) As PropertyDescriptorCollection
            Dim ordered = TypeDescriptor.GetProperties(value, attributes).Cast(Of PropertyDescriptor)().
                OrderBy(Function(p) If(CType(p.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)?.Order, Integer.MaxValue))
            Return New PropertyDescriptorCollection(ordered.ToArray())
        End Function
    End Class

End Namespace
