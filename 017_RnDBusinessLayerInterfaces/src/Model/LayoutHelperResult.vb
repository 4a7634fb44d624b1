Imports System.Collections.Generic

Namespace Model

	''' <summary>
	''' Each list follows layout order, not id order, so sorting loses that order. The lists are
	''' independent of one another, and each is Nothing until set.
	''' </summary>
	Public Class LayoutHelperResult

		''' <summary>
		''' List of the attribute's ids (order is the same as the order on the layout).
		''' </summary>
		Public Property AttributeIds() As List(Of Decimal)

		''' <summary>
		''' List of the info field ids (order is the same as the order on the layout).
		''' </summary>
		Public Property InfoFieldIds() As List(Of Decimal)

		''' <summary>
		''' List of the location type's ids (order is the same as the order on the layout).
		''' </summary>
		Public Property LocationTypeIds() As List(Of Decimal)

		''' <summary>
		''' List of the material attribute's ids (order is the same as the order on the layout).
		''' </summary>
		Public Property MaterialAttributeIds() As List(Of Decimal)

		''' <summary>
		''' List of the material property's descriptions (order is the same as the order on the layout).
		''' </summary>
		Public Property MaterialProperties() As List(Of String)

	End Class

	Public Class BarcodeScanInDetailsTabResponseDTO
		Inherits Global.RnD.Common.Interfaces.BaseDTO

		Public Property TransactionId As Long
		Public Property Message As String
		Public Property MessageType As Global.RnD.Common.Enums.MessageType
		Public Property Refresh As Boolean

	End Class

End Namespace
