Imports System.ComponentModel

Namespace Core
    ''' <summary>
    ''' A type descriptor whose property list can be changed, e.g. to hide a property from a PropertyGrid:
    ''' New(type).FromComponent(obj), RemoveProperty(name), then set as SelectedObject.
    ''' </summary>
    Public Class DynamicTypeDescriptor
        Inherits CustomTypeDescriptor

        Private ReadOnly Properties As List(Of PropertyDescriptor)
        Private ReadOnly Instance As Object

        Public Sub New(type As Type)
            MyBase.New(TypeDescriptor.GetProvider(type).GetTypeDescriptor(type))
            Properties = TypeDescriptor.GetProperties(type).Cast(Of PropertyDescriptor)().ToList()
        End Sub

        Private Sub New(component As Object)
            MyBase.New(TypeDescriptor.GetProvider(component).GetTypeDescriptor(component))
            Properties = TypeDescriptor.GetProperties(component).Cast(Of PropertyDescriptor)().ToList()
            Instance = component
        End Sub

        ''' <summary>A descriptor of the object itself, with the properties it has (a connection string builder's keys).</summary>
        Public Function FromComponent(component As Object) As DynamicTypeDescriptor
            Return New DynamicTypeDescriptor(component)
        End Function

        Public Sub RemoveProperty(name As String)
            Properties.RemoveAll(Function(p) p.Name = name)
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return New PropertyDescriptorCollection(Properties.ToArray())
        End Function

        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Return New PropertyDescriptorCollection(Properties.Where(Function(p) attributes Is Nothing OrElse p.Attributes.Contains(attributes)).ToArray())
        End Function

        Public Overrides Function GetPropertyOwner(pd As PropertyDescriptor) As Object
            Return If(Instance, MyBase.GetPropertyOwner(pd))
        End Function

    End Class
End Namespace
