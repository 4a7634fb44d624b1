' Entity row keyed by FL_TP plus EXTENSION that pairs each extension with a MIME_TYPE and links
' back to its parent RndvFlTp.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvFlTpExt
    Inherits BaseEntity
    Implements IEntity
    <EntityKey(1)>
    Public Property FL_TP As Decimal
    <EntityKey(2)>
    Public Property EXTENSION As String
    Public Property MIME_TYPE As String

    Public Overridable Property RndvFlTp As RndvFlTp
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
