' Maps a language-specific short and long description for an ID, with one row for each combination
' of ID and LANG_ID.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvBlobLang
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property ID() As Decimal

    <EntityKey(2)>
    Public Property LANG_ID() As Decimal
    Public Property SHORT_DESC() As String
    Public Property DESCRIPTION() As String
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
