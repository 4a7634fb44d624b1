' Defines a language lookup entity keyed by a single decimal LANGUAGE value, with short and full
' text descriptions; ToString delegates to RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports Microsoft.SqlServer
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Interfaces
Public Class RndvLang
	Inherits BaseEntity
	Implements IEntity
	Implements IHasSequence

	<EntityKey(1)> Public Property LANGUAGE As Decimal

	Public Property SHORT_DESC As String
	Public Property [DESCRIPTION] As String

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
