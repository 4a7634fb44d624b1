' Lookup entity keyed by ID whose short and long descriptions are exposed through
' IHasDescriptions; it also declares IHasSequence, and its ToString text comes from
' RnDConnection.GetStringFunction.
Imports RnD.Common.Enums
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvPcGo : Inherits BaseEntity : Implements IEventRules : Implements IEntity
    Implements IHasSequence, IHasDescriptions

    <EntityKey(1)> Public Property ID As Decimal 'ID
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC 'SHORT_DESC
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION 'DESCRIPTION
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
