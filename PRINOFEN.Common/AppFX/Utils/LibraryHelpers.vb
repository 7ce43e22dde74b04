Imports System.ComponentModel
Imports System.Reflection

Namespace Global.Library.Helpers.[Object]

    ''' <summary>
    ''' The property descriptors of a type, read once per type.
    ''' </summary>
    Public NotInheritable Class TypeDescriptorHelper(Of T)
        Public Shared ReadOnly Property Properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
    End Class

    ''' <summary>
    ''' The public instance properties of a type, all of them or only those marked with a given attribute.
    ''' </summary>
    Public NotInheritable Class ReflectionHelper(Of T)
        Public Shared Function GetProperties() As IList(Of PropertyInfo)
            Return GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        End Function

        Public Shared Function GetProperties(attributeType As Type) As IList(Of PropertyInfo)
            Return GetProperties().Where(Function(p) p.IsDefined(attributeType, True)).ToList()
        End Function
    End Class

End Namespace
