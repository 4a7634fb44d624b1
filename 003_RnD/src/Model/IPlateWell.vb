' Describes a well on a plate, with fixed row and column numbers and a settable style, icon and
' well type.
Imports System
Imports RnD.Common

Namespace Model

	Public Interface IPlateWell
		Inherits IStandardCustomizationObject

		Property Style As String
		Property Icon As String
		ReadOnly Property ColumnNo As Decimal
		ReadOnly Property RowNo As Decimal
		Property WellType As Decimal

	End Interface
End Namespace
