' Maps one row identified by an eleven-part composite key running from PL to CELL, plus a
' REANALYSIS value. It navigates to an RndvScMeCell and an RndvPl record, and
' RnDConnection.GetStringFunction builds its text form.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Public Class RndvPlScMeCell
    Inherits BaseEntity
    Implements IEntity, IEventRules

#Region "Properties"

    ''' <summary>
    ''' The EntityKey number gives this property's position in the composite key, so the eleven keys
    ''' are ordered 1 to 11.
    ''' </summary>
    <EntityKey(1)>
    Public Property PL As Decimal
    <EntityKey(2)>
    Public Property COLNR As Decimal

    <EntityKey(3)>
    Public Property ROWNR As Decimal

    <EntityKey(4)>
    Public Property SC As Decimal

    <EntityKey(5)>
    Public Property PG As Decimal

    <EntityKey(6)>
    Public Property PGNODE As Decimal

    <EntityKey(7)>
    Public Property PA As Decimal

    <EntityKey(8)>
    Public Property PANODE As Decimal

    <EntityKey(9)>
    Public Property [ME] As Decimal

    <EntityKey(10)>
    Public Property MENODE As Decimal

    <EntityKey(11)>
    Public Property CELL As Decimal
    ''' <summary>
    ''' REANALYSIS has no EntityKey attribute, so it is plain data and not part of the row's
    ''' identity.
    ''' </summary>
    Public Property REANALYSIS As Decimal
    Public Overridable Property RndvScMeCell As RndvScMeCell
    Public Overridable Property RndvPl As RndvPl

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
