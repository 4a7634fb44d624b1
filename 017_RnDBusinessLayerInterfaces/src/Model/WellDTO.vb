' A field-only record for one well. It holds the well's row and column position and, for the
' sample, method and cell placed in it, a numeric id beside a text value. It has no behavior
' beyond what BaseDTO supplies.
Imports System.ComponentModel.DataAnnotations
Imports YAXLib
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.WS.CoreInterfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model

	Public Class WellDTO
		Inherits BaseDTO

		Public Property Description As String
		Public Property Style As String
		Public Property AssignableObject As String
		Public Property LogHistory As NullableBool
		Public Property RowNumber As Decimal
		Public Property ColumnNumber As Decimal
		Public Property SampleId As Decimal
		Public Property SampleDescription As String
		Public Property MethodId As Decimal
		Public Property MethodDescription As String
		''' <summary>
		''' Cell holds the text counterpart of CellId, in the same way as the Sample and Method id
		''' and description pairs above.
		''' </summary>
		Public Property CellId As Decimal
		Public Property Cell As String
		Public Property SampleType As String
		Public Property Unit As String
		Public Property MethodNode As String

	End Class

End Namespace
