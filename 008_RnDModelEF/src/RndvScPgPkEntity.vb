' Entity holding only a three-part decimal key, ordered SC, PG, PGNODE by EntityKey. Unlike the
' RndvScPa rows, it carries no history attributes or audit fields.
Imports System

Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Util
Imports LorriVio.Logger
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Interfaces

  
Partial Public class RndvScPgPk
	Inherits BaseEntity
    Implements IEventRules, IEntity

    <EntityKey(1)> _
    Public Property SC As Decimal
    <EntityKey(2)> _
    Public Property PG As Decimal
    <EntityKey(3)> _
    Public Property PGNODE As Decimal

	Public Overrides Function ToString() as String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
