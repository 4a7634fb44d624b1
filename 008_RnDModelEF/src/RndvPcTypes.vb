' Entity keyed by ID that pairs a PriceBehaviour value with a description and holds the
' RndvFmMatPrice rows tied to it; ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common.Enums
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvPcTypes : Inherits BaseEntity : Implements IEventRules : Implements IEntity

    <EntityKey(1)> Public Property ID As Decimal 'ID
    Public Property BEHAVIOUR As PriceBehaviour 'BEHAVIOUR
    Public Property DESCRIPTION As String 'DESCRIPTION
    ''' <summary>
    ''' Starts as an empty HashSet so a new instance can add related rows without a null check;
    ''' Overridable lets the framework swap in a proxy.
    ''' </summary>
    Public Overridable Property RndvFmMatPrice As ICollection(Of RndvFmMatPrice) = New HashSet(Of RndvFmMatPrice)
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
