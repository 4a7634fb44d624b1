' Builds the cells of formulation builder rows, one per sheet column, from each column's request,
' formulation id and root material unique id captured at construction. GetFirstChildOccurance
' takes, per column, the first matching material out of a shared list. FillCells adds one cell per
' column to a row and queues each cell that has no material together with its parent cell.
' GenerateUniqueIds runs after all rows are filled and gives the queued cells fresh ids and parent
' links.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Public Class FormulationBuilderCellCreator
	Private ReadOnly mConfig() As RootInfos
	''' <summary>
	''' Empty cells paired with the cell they hang under, in fill order. GenerateUniqueIds relies on
	''' parents being queued before their children.
	''' </summary>
	Private ReadOnly mEmptyCells As New List(Of Tuple(Of FormulationBuilderRowCellDTO, FormulationBuilderRowCellDTO))

	Public Sub New(aColumnDef As List(Of RndvFbSheetColumn))
		ReDim mConfig(0 To aColumnDef.Count - 1)
		Init(aColumnDef)
	End Sub

	Private Sub Init(aColumnDef As List(Of RndvFbSheetColumn))
		For i = 0 To aColumnDef.Count - 1
			Dim dbColDef As RndvFbSheetColumn = aColumnDef(i)
			mConfig(i) = New RootInfos With {
				.Request = dbColDef.RQ,
				.FormulationId = dbColDef.FM,
				.MUID = dbColDef.MAT_UNIQUE_ID
			}
		Next
	End Sub

	Public Function GetFirstChildOccurance(
		aFrom As List(Of FormulationMaterialDTO), aSp As Decimal, aVersion As Decimal) As List(Of FormulationMaterialDTO)

		Dim result As New List(Of FormulationMaterialDTO)
		For i = 0 To mConfig.Length - 1
			Dim lRequest = mConfig(i).Request
			Dim firstRInSameRCG As FormulationMaterialDTO = aFrom.FirstOrDefault(
				Function(x)
					Return x.Request = lRequest AndAlso x.Specification = aSp AndAlso x.SpecificationVersion = aVersion
				End Function
			)
			If firstRInSameRCG IsNot Nothing Then
				result.Add(firstRInSameRCG)
				' Removing the match lets two columns with the same request get different
				' materials, in list order, and keeps later calls from picking it again.
				aFrom.Remove(firstRInSameRCG)
			End If
		Next

		Return result
	End Function

	Public Sub FillCells(
		aBuilderRow As FormulationBuilderRowDTO, aParent As FormulationBuilderRowDTO, aMaterials As List(Of FormulationMaterialDTO))

		For i = 0 To mConfig.Length - 1
			Dim lRootInfos As RootInfos = mConfig(i)
			Dim lMaterial As FormulationMaterialDTO =
				aMaterials.FirstOrDefault(Function(x) x.Request = lRootInfos.Request)
			Dim lCell As FormulationBuilderRowCellDTO
			If (lMaterial Is Nothing) Then
				lCell = New FormulationBuilderRowCellDTO With {.FormulationId = lRootInfos.FormulationId}
				' The parent is the parent row's cell at the same column index, so the parent row
				' must already be filled. A top row gets a new cell that carries the column's root
				' MUID.
				mEmptyCells.Add(Tuple.Create(lCell, If(aParent IsNot Nothing, aParent.Cells(i), New FormulationBuilderRowCellDTO With {.MaterialUniqueId = lRootInfos.MUID})))
			Else
				lCell = FormulationBuilderMapper.MapCell(lMaterial, lRootInfos.FormulationId)
			End If
			aBuilderRow.Cells.Add(lCell)
		Next
	End Sub

	Private Class RootInfos
		Friend Request As Decimal
		Friend FormulationId As Decimal
		Friend MUID As Decimal
	End Class

	Friend Sub GenerateUniqueIds(aFormulationMaterials As IFormulationMaterials)
		Dim nextId = mEmptyCells.Count
		If nextId > 0 Then
			Dim newMuids As List(Of Decimal) = aFormulationMaterials.GetFormulationMaterialUniqueIDs(nextId)
			For i As Integer = 0 To nextId - 1
				Dim lEmptyCellAndParent = mEmptyCells(i)
				' If the parent cell was itself empty, it sits earlier in the queue and already
				' holds its new id when it is read here.
				With lEmptyCellAndParent.Item1
					.ParentUniqueId = lEmptyCellAndParent.Item2.MaterialUniqueId
					.MaterialUniqueId = newMuids(i)
				End With
			Next
		End If
	End Sub

End Class
