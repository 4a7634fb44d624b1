' Link entity that joins a CM record to one version of a DC record through the three-part key CM,
' DC, DC_VERSION. It has navigation properties to both sides, last-comment text, and an optional
' assignment date and assigner.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvCmDc
    Inherits BaseEntity
    Implements IEntity
    Implements IEntityWithLastComment
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal
    <Attributes.EntityKey(2)>
    Public Property DC As Decimal
    <Attributes.EntityKey(3)>
    Public Property DC_VERSION As Decimal
    Public Property LAST_COMMENT As String Implements RnD.Common.Interfaces.IEntityWithLastComment.LAST_COMMENT
    ''' <summary>
    ''' Both assignment fields are nullable, so a link can exist without any assignment recorded.
    ''' </summary>
    Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
    Public Property ASSIGN_BY As Nullable(Of Decimal)
    Public Overridable Property RndvCm As RndvCm
    Public Overridable Property RndvDc As RndvDc
    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
