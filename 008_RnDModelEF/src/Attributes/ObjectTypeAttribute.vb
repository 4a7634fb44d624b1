Imports RnD.Common.Enums

Namespace Attributes

    ''' <summary>
    ''' The object type of an entity and its numeric id (EntityMetaData, GetObjectType, GetObjectTypeMapping).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public Class ObjectTypeAttribute
        Inherits Attribute

        Public Sub New(aObjectType As ObjectType, aId As Integer)
            ObjectType = aObjectType
            Id = aId
        End Sub

        Public ReadOnly Property ObjectType As ObjectType
        Public ReadOnly Property Id As Integer
    End Class

End Namespace
