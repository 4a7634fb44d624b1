' Entity row keyed by nine Decimal properties, marked with EntityKey attributes numbered 1 to 9,
' and linked to one RndvRScMeCell through a navigation property; ToString hands the instance to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRScMeCellSpreadSheet : Inherits BaseEntity : Implements IEventRules, IEntity


    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property PG As Decimal
    <EntityKey(3)> Public Property PGNODE As Decimal
    <EntityKey(4)> Public Property PA As Decimal
    <EntityKey(5)> Public Property PANODE As Decimal
    <EntityKey(6)> Public Property [ME] As Decimal
    <EntityKey(7)> Public Property MENODE As Decimal
    <EntityKey(8)> Public Property REANALYSIS As Decimal
    <EntityKey(9)> Public Property CELL As Decimal
    ''' <summary>
    ''' ID carries no EntityKey attribute, so it is not one of the nine key properties above.
    ''' </summary>
    Public Property ID As Decimal



    Public Overridable Property RndvRScMeCell As RndvRScMeCell

    ''' <summary>
    '''     Returns a string that represents this relationship entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
