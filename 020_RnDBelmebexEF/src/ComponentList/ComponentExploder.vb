Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF

''' <summary>
''' Operations of exploding component into the structure of those component
''' </summary>
Namespace ComponentList
Public Class ComponentExploder

	Private mTreeUtils As ComponentListTree

	Public Sub New(aTreeUtils As ComponentListTree)
		mTreeUtils = aTreeUtils
	End Sub

	''' <summary>
	''' TSI-205
	''' </summary>
	''' <param name="aRoot">Root component</param>
	''' <param name="aComponentToReplace">Identifier of component to replace</param>
	<LogAndDontThrowAspect>
	Public Sub ExplodeComponent(aRoot As ComponentTreeNode, aComponentToReplace As Decimal)
		Dim lNodeToRemove = mTreeUtils.FindNodeByIdentifier(aComponentToReplace, aRoot)

		'Node is without children, cannot explode
		If (Not lNodeToRemove.Childs.Any()) Then
			Return
		End If

		Dim lParent = mTreeUtils.GetParent(aRoot, lNodeToRemove)
		' The position is taken before removal so that the children take the place of the removed
		' node.
		Dim lIndex = lParent.Childs.IndexOf(lNodeToRemove)

		'Remove node from origianl tree
		RemoveTheNodeFromTheTree(lNodeToRemove, lParent)

		'Recalculate quantities (so that coresponds to the parent amount) and return back to the tree.
		RecalculateChildQuantitiesToMakeUpTheirParent(lNodeToRemove)

		' This runs after rescaling, so quantities merged into existing siblings are already in
		' the parent's scale.
		MergeChildrenWithParentLevel(lNodeToRemove, lParent, lIndex)
	End Sub

	''' <summary>
	''' Recalculates quanitites in case when they are available
	''' </summary>
	''' <param name="aTargetNode">Node to reclaculate chidlren</param>
	<LogAndDontThrowAspect>
	Private Sub RecalculateChildQuantitiesToMakeUpTheirParent(aTargetNode As ComponentTreeNode)
		'children quantity total
		Dim lChildQuantitySum = aTargetNode.Childs.Sum(Function(x) x.Data.Quantity.GetValueOrDefault())

		For Each lChild As ComponentTreeNode In aTargetNode.Childs
			' For example, a parent of 50 with children of 2 and 3 (sum 5) gives 20 and 30. A
			' child with no quantity counts as 0 in the sum and stays Nothing.
			lChild.Data.Quantity = CalculateChildQuantity(aTargetNode, lChildQuantitySum, lChild)
		Next
	End Sub

	<LogAndDontThrowAspect>
	Private Function CalculateChildQuantity(aTargetNode As ComponentTreeNode, aSumOfChildren As Decimal, aChild As ComponentTreeNode) As Decimal?
		'Parent quantity or child quantity is null
		If (aSumOfChildren = 0 OrElse aTargetNode.Data.Quantity Is Nothing OrElse
				aChild.Data.Quantity Is Nothing) Then
			Return Nothing
		End If

		Return aTargetNode.Data.Quantity * aChild.Data.Quantity / aSumOfChildren
	End Function

	<LogAndDontThrowAspect>
	Private Sub RemoveTheNodeFromTheTree(aNodeToRemove As ComponentTreeNode, aParentOfNodeToRemove As ComponentTreeNode)
		mTreeUtils.RemoveNodeByIdentifier(aParentOfNodeToRemove, aNodeToRemove.Data.Identifier)
	End Sub


	''' <summary>
	''' Adds children to parent to the position given by aIndexToInsert
	''' increments index when adding children and set parent
	''' </summary>
	''' <param name="aTargetNode">Children to merge to parent</param>
	''' <param name="aParentOfTargetNode">Parent to merge with</param>
	''' <param name="aIndexToInsert">Index where to merge childrens</param>
	<LogAndDontThrowAspect>
	Private Sub MergeChildrenWithParentLevel(aTargetNode As ComponentTreeNode, aParentOfTargetNode As ComponentTreeNode,
											 aIndexToInsert As Integer)
		For Each lChildNode As ComponentTreeNode In aTargetNode.Childs
			' Children are matched to siblings by ID, not by Identifier, so a repeated ingredient
			' merges into one node.
			Dim lExistingChild = aParentOfTargetNode.Childs.FirstOrDefault(Function(x) x.Data.ID.Value = lChildNode.Data.ID.Value)
			'if there is not child with the same id, add new node
			If (lExistingChild Is Nothing) Then
				aParentOfTargetNode.Childs.Insert(aIndexToInsert, lChildNode)
				' Advancing the index keeps the exploded children in their original order.
				aIndexToInsert += 1

				ReparentNode(aParentOfTargetNode, lChildNode)
			Else
				' When either side has a quantity, a missing one counts as 0. When neither has
				' one, the quantity stays Nothing.
				If (lExistingChild.Data.Quantity IsNot Nothing OrElse lChildNode.Data.Quantity IsNot Nothing) Then
					lExistingChild.Data.Quantity = lExistingChild.Data.Quantity.GetValueOrDefault() + lChildNode.Data.Quantity.GetValueOrDefault()
				End If

				mTreeUtils.MergeAllergens(lExistingChild, lChildNode)
			End If
		Next
	End Sub

	<LogAndDontThrowAspect>
	Private Sub ReparentNode(aNewParent As ComponentTreeNode, aChildNode As ComponentTreeNode)
		' Direct children of the root carry no ParentIdentifier.
		If (aNewParent.IsRoot) Then
			aChildNode.Data.ParentIdentifier = Nothing
		Else
			aChildNode.Data.ParentIdentifier = aNewParent.Data.Identifier
		End If
	End Sub
End Class
End Namespace
