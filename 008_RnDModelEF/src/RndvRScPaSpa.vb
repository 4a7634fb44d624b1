' Entity row keyed by six Decimal properties marked EntityKey 1 to 6, carrying limit, spec,
' deviation and target values for that key; ToString hands the instance to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRScPaSpa : Inherits BaseEntity : Implements IEventRules, IEntity

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property PG As Decimal
    <EntityKey(3)> Public Property PGNODE As Decimal
    <EntityKey(4)> Public Property PA As Decimal
    <EntityKey(5)> Public Property PANODE As Decimal
    <EntityKey(6)> Public Property REANALYSIS As Decimal
    ''' <summary>
    ''' Every numeric value from here to HIGH_DEV is Nullable(Of Double), so Nothing means no value
    ''' was set rather than zero.
    ''' </summary>
    Public Property LOW_LIMIT As Nullable(Of Double)
    Public Property HIGH_LIMIT As Nullable(Of Double)
    Public Property LOW_SPEC As Nullable(Of Double)
    Public Property HIGH_SPEC As Nullable(Of Double)
    Public Property LOW_DEV As Nullable(Of Double)
    ''' <summary>
    ''' Held as a String, unlike the numeric LOW_DEV beside it.
    ''' </summary>
    Public Property REL_LOW_DEV As String
    Public Property TARGET As Nullable(Of Double)
    Public Property HIGH_DEV As Nullable(Of Double)
    Public Property REL_HIGH_DEV As String

    ''' <summary>
    '''     Returns a string that represents this relationship entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
