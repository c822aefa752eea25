' Orders the properties that a PropertyGrid shows for the point and line classes: each property
' carries <PropertyOrder(n)>, and the class names PropertySorter as its TypeConverter.
Namespace PropertyOrdering
    <System.AttributeUsage(System.AttributeTargets.Property)>
    Public Class PropertyOrderAttribute
        Inherits System.Attribute

        Public Sub New(order As Integer)
            Me.Order = order
        End Sub

        Public ReadOnly Property Order As Integer
    End Class

    ''' <summary>
    ''' Hands the grid the properties sorted by their PropertyOrder; properties without one keep
    ''' their place among those with order 0.
    ''' </summary>
    Public Class PropertySorter
        Inherits System.ComponentModel.ExpandableObjectConverter

        Public Overrides Function GetPropertiesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetProperties(context As System.ComponentModel.ITypeDescriptorContext, value As Object, attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
            Dim pdc As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(value, attributes)
            Dim names As String() = pdc.Cast(Of System.ComponentModel.PropertyDescriptor)() _
                .OrderBy(Function(p) If(TryCast(p.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)?.Order, 0)) _
                .Select(Function(p) p.Name).ToArray()
            Return pdc.Sort(names)
        End Function
    End Class
End Namespace
