' Maps a record keyed by a single Decimal RSS number, with a short and a full description, turned
' into text by the shared connection helper.
Imports System.ComponentModel
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Partial Public Class RndvRss
    Inherits BaseEntity
    Implements IEntity
    Implements IHasSequence
    <EntityKey(1)>
    Public Property RSS As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
