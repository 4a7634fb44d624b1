' Link entity keyed by SC then SC_CHILD, with a SEQ value and two RndvSc navigation properties,
' Sample and ChildSample. It has no history or audit fields, and ToString defers to
' RnDConnection.GetStringFunction.
Imports System

Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Util
Imports LorriVio.Logger
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Interfaces

  
Partial Public class RndvScSc
	Inherits BaseEntity
    Implements IEventRules, IEntity

    <EntityKey(1)> _
    Public Property SC As Decimal
    <EntityKey(2)> _
    Public Property SC_CHILD As Decimal
    Public Property SEQ As Decimal
    Public Overridable Property Sample As RndvSc
    Public Overridable Property ChildSample As RndvSc

	Public Overrides Function ToString() as String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
