' Keys a counter value by object type and object id.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvUcObjectCounter
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property OBJECT_TP As String
    <EntityKey(2)>
    Public Property OBJECT_ID As String
    ''' <summary>
    ''' Nullable, so a row may carry no count.
    ''' </summary>
    Public Property OBJECT_COUNTER As Decimal?


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
