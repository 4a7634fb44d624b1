' Fetches attribute rows from RndvBomItemAu for every child node of an exploded bill-of-material
' tree. The tree is walked recursively to collect one key per non-root node. Each key matches on
' the parent's SP, SP_Version, Alternative, BomUsage and component location, plus the child's item
' number. The keys become one OR-ed query predicate, further filtered to the requested AU values.
' With more than 50 keys the query runs in batches of 50 and the results are concatenated.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports System.Linq.Expressions

Public Class BillOfMaterialAttributesGetter
	Private mSession As ISession(Of RnDConnection)
	Private mExplosionItem As BillOfMaterialExplosionItemDTO

	''' <summary>
	''' Both the batch size and the trigger for batching; for example, 120 keys give batches of 50,
	''' 50 and 20.
	''' </summary>
	Private Const mSplitThreshold As Integer = 50

	Private Class BoMAttributeMeta
		Public SP As Decimal
		Public SP_Version As Decimal
		Public Location As Decimal
		Public Alternative As Decimal

		Public BomUsage As Decimal
		Public ItemNumber As Decimal
		Public BomLevel As Decimal
	End Class

	Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aExplosionItem As BillOfMaterialExplosionItemDTO)
		MyBase.New()

		mSession = aSession
		mExplosionItem = aExplosionItem

	End Sub

	''' <summary>
	''' Returns only rows whose AU is in aAttributes; with no child nodes the predicate stays False
	''' and the list is empty.
	''' </summary>
	Public Function GetBoMAttributes(ByVal aAttributes As List(Of Decimal)) As List(Of RndvBomItemAu)
		Dim metaList As New List(Of BoMAttributeMeta)
		PopulateListToFetch(mExplosionItem, Nothing, metaList)


		If metaList.Count() > mSplitThreshold Then
			Dim splitedList = SplitList(metaList)
			Dim ret = New List(Of RndvBomItemAu)()

			For Each partList As List(Of BoMAttributeMeta) In splitedList

				' Seeding with False makes the fold equal to the plain disjunction of the key
				' tests.
				Dim pred As Expression(Of Func(Of RndvBomItemAu, Boolean)) = Function(item) False


				pred = partList.Aggregate(pred, Function(acc, item) acc.OrElse(GetSearchExpr(item)))
				ret.AddRange((From x In mSession.Context.RndvBomItemAu.Where(pred)
							  Where aAttributes.Contains(x.AU)).ToList())
			Next
			Return ret
		Else

			Dim pred As Expression(Of Func(Of RndvBomItemAu, Boolean)) = Function(item) False
			pred = metaList.Aggregate(pred, Function(acc, item) acc.OrElse(GetSearchExpr(item)))
			Dim searchQuery = mSession.Context.RndvBomItemAu.Where(pred)

			Return (From x In searchQuery
					Where aAttributes.Contains(x.AU)).ToList()
		End If

	End Function

	Private Function SplitList(ByVal aList As List(Of BoMAttributeMeta)) As List(Of List(Of BoMAttributeMeta))
		Dim ret As New List(Of List(Of BoMAttributeMeta))
		Dim tmp As New List(Of BoMAttributeMeta)

		For Each item In aList
			tmp.Add(item)
			If tmp.Count() = mSplitThreshold Then
				ret.Add(tmp)
				tmp = New List(Of BoMAttributeMeta)
			End If
		Next

		' Adds the remainder batch. When the count is an exact multiple of 50, the batch added
		' here is empty; its predicate stays False, so it adds no rows.
		If Not ret.Contains(tmp) Then
			ret.Add(tmp)
		End If
		Return ret
	End Function

	''' <summary>
	''' Builds a =&gt; a.SP = … AndAlso … over six properties. Expression.Property throws if a name
	''' is absent from RndvBomItemAu, and Expression.Equal throws if a property is not Decimal.
	''' </summary>
	Private Function GetSearchExpr(ByVal aItem As BoMAttributeMeta) As Expression(Of Func(Of RndvBomItemAu, Boolean))
		Dim param As ParameterExpression =
			Expression.Parameter(GetType(RndvBomItemAu), "a")
		Dim ret As Expression(Of Func(Of RndvBomItemAu, Boolean)) _
			= Expression.Lambda(Of Func(Of RndvBomItemAu, Boolean))(Expression.AndAlso(Expression.AndAlso(Expression.AndAlso(Expression.AndAlso(Expression.AndAlso(
			  Expression.Equal(Expression.Property(param, "SP"), Expression.Constant(aItem.SP)),
			  Expression.Equal(Expression.Property(param, "SP_VERSION"), Expression.Constant(aItem.SP_Version))),
			  Expression.Equal(Expression.Property(param, "LO"), Expression.Constant(aItem.Location))),
			  Expression.Equal(Expression.Property(param, "ALTERNATIVE"), Expression.Constant(aItem.Alternative))),
			  Expression.Equal(Expression.Property(param, "BOM_USAGE"), Expression.Constant(aItem.BomUsage))),
			  Expression.Equal(Expression.Property(param, "ITEM_NUMBER"), Expression.Constant(aItem.ItemNumber))),
			  param)
		Return ret
	End Function

	''' <summary>
	''' Walks the tree depth-first in pre-order. The top call passes Nothing as parent, so the root
	''' must have BomLevel 0.
	''' </summary>
	Private Sub PopulateListToFetch(ByVal aCurrent As BillOfMaterialExplosionItemDTO, aParent As BillOfMaterialExplosionItemDTO, aListToFetch As List(Of BoMAttributeMeta))
		If aCurrent.BomLevel <> 0 Then
			aListToFetch.Add(New BoMAttributeMeta With {
				.SP = aParent.SP.GetValueOrDefault(),
				.SP_Version = aParent.SP_Version.GetValueOrDefault(),
				.Alternative = aParent.Alternative.GetValueOrDefault(),
				.BomUsage = aParent.BomUsage.GetValueOrDefault(),
				.Location = aParent.ComponentLocation,
				.ItemNumber = aCurrent.ItemNumber,
				.BomLevel = aCurrent.BomLevel
			})
		End If
		For Each item In aCurrent.Items
			PopulateListToFetch(item, aCurrent, aListToFetch)
		Next

	End Sub

End Class
