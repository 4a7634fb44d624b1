Namespace Model
    ''' <summary>
    ''' Marks a wrapper property that holds a collection, with the type of its items. It carries no
    ''' logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class CollectionAttribute
        Inherits Attribute

        Public Sub New(aItemType As Type)
            ItemType = aItemType
        End Sub

        Public ReadOnly Property ItemType As Type
    End Class
End Namespace
