' Holds one node of a bill-of-material explosion tree, extending BillOfMaterialItem with display
' and error text, a level and a path, and nesting its children in Items.
' ComponentDeclarationBillOfMaterialDTO pairs a root explosion node with grouped component records
' and a validity flag.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common

Namespace Model
	Public Class BillOfMaterialExplosionItemDTO : Inherits BillOfMaterialItem

#Region "Properties"
		Public Property StringQuantity As String
		Public Property QuantityFormat As String
		Public Property ExplosionError As String
		Public Property ExplosionWarning As String
		Public Property BomLevel As Decimal
		Public Property ImageLink As String
		Public Property Items As List(Of BillOfMaterialExplosionItemDTO)
		Public Property IsRecursive As Boolean = False
		Public Property Path As String
		Public Property GroupBy As BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO
		Public Property ComponentAlternative As Decimal
		Public Property IsAccessible As String
		''' <summary>
		''' Starts as an empty list, so components can be added without a null check.
		''' </summary>
		Public Property Components As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO) = New List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)
#End Region

#Region "Constructor"
		Public Sub New()
			' Each new node begins with an empty child list rather than Nothing.
			Items = New List(Of BillOfMaterialExplosionItemDTO)
		End Sub

#End Region

	End Class

	Public Class ComponentDeclarationBillOfMaterialDTO

		Public Property Explosion As BillOfMaterialExplosionItemDTO
		Public Property GroupComponents As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)
		Public Property ExplosionIsValid As Boolean

	End Class
End Namespace
