' Copies and synchronises a layout's child data. The detail, BOM header detail and preference
' collections are reconciled against their previous state. Per-language titles and descriptions
' are copied from one layout version to another. Parameter group layouts get a fixed
' parameter-value column. The copy routines only add new entities to the shared Session.Context,
' so the rows are written when that context is saved. The ID and version arguments must have
' values, because each is read with .Value.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Layout
	Partial Public Class Layout
		Inherits Base.BusinessObject
		Implements RnD.BusinessLayer.Interfaces.Layout.ILayout

		''' <summary>
		''' When aCreateNewObj is True, every old list is passed as empty, so each child collection
		''' treats all incoming items as new instead of comparing them with the previous layout. A
		''' Nothing collection on either side also becomes an empty list.
		''' </summary>
		Private Sub UpdateRelatedProperties(aNewLayout As LayoutFullDTO, aOldLayout As LayoutFullDTO, Optional aCreateNewObj As Boolean = False)
			Me.LayoutDetails.Update(If(aNewLayout.LayoutDetails IsNot Nothing, aNewLayout.LayoutDetails.ToList, New List(Of LayoutDetailDTO)()), If((aOldLayout.LayoutDetails IsNot Nothing) AndAlso Not aCreateNewObj, aOldLayout.LayoutDetails.ToList, New List(Of LayoutDetailDTO)()), aNewLayout.ID, aNewLayout.ObjectVersion, aNewLayout.LayoutType)

			Me.BomHeaderLayoutDetails.Update(If(aNewLayout.BomHeaderLayoutDetails IsNot Nothing, aNewLayout.BomHeaderLayoutDetails.ToList, New List(Of BomHeaderLayoutDetailDTO)()), If((aOldLayout.BomHeaderLayoutDetails IsNot Nothing) AndAlso Not aCreateNewObj, aOldLayout.BomHeaderLayoutDetails.ToList, New List(Of BomHeaderLayoutDetailDTO)()), aNewLayout.ID, aNewLayout.ObjectVersion, aNewLayout.LayoutType)

			' Unlike the two detail collections above, preferences are not given the layout type.
			Me.LayoutPreferences.Update(If(aNewLayout.Preferences IsNot Nothing, aNewLayout.Preferences.ToList, New List(Of LayoutPreferenceDTO)()), If((aOldLayout.Preferences IsNot Nothing) AndAlso Not aCreateNewObj, aOldLayout.Preferences.ToList, New List(Of LayoutPreferenceDTO)()), aNewLayout.ID, aNewLayout.ObjectVersion)

		End Sub

		''' <summary>
		''' Clones each per-language column title of the source layout version onto the target
		''' layout. SEQ is kept so that every title still matches the same column position.
		''' </summary>
		Private Sub AddTranslationsToGridLayoutHeaders(aSourceID As Decimal?, aSourceVersion As Decimal?, aTargetLyID As Decimal?, aTargetLyVersion As Decimal?)
			Dim rndvLyDetailsLangQuery = From x In Session.Context.RndvLyDetailsLang Where x.LY = aSourceID.Value AndAlso x.VERSION = aSourceVersion.Value Select x
			For Each x In rndvLyDetailsLangQuery

				Dim newEntity As New RnD.Model.EF.RndvLyDetailsLang

				newEntity.LY = aTargetLyID.Value
				newEntity.VERSION = aTargetLyVersion.Value
				newEntity.SEQ = x.SEQ
				newEntity.LANG_ID = x.LANG_ID
				newEntity.DISP_TITLE = x.DISP_TITLE

				Session.Context.RndvLyDetailsLang.Add(newEntity)

			Next
		End Sub

		''' <summary>
		''' Performs the same copy as for grid column titles, applied to the BOM header column
		''' titles.
		''' </summary>
		Private Sub AddTranslationsToBomHeaderLayoutHeaders(aSourceID As Decimal?, aSourceVersion As Decimal?, aTargetLyID As Decimal?, aTargetLyVersion As Decimal?)
			Dim rndvLyBomHeaderDetailsLangQuery = From x In Session.Context.RndvLyBomHeaderDetailsLang Where x.LY = aSourceID.Value AndAlso x.VERSION = aSourceVersion.Value Select x
			For Each x In rndvLyBomHeaderDetailsLangQuery

				Dim newEntity As New RnD.Model.EF.RndvLyBomHeaderDetailsLang

				newEntity.LY = aTargetLyID.Value
				newEntity.VERSION = aTargetLyVersion.Value
				newEntity.SEQ = x.SEQ
				newEntity.LANG_ID = x.LANG_ID
				newEntity.DISP_TITLE = x.DISP_TITLE

				Session.Context.RndvLyBomHeaderDetailsLang.Add(newEntity)

			Next
		End Sub

		''' <summary>
		''' Unlike the two header copies, each row keeps the layout ID it was read with, which
		''' equals aParentID, and only the version changes. For example, rows of layout 5 version 2
		''' are duplicated as layout 5 version aCurrentVersion.
		''' </summary>
		Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
			Dim rndvLyLangQuery = From x In Session.Context.RndvLyLang Where x.LY = aParentID.Value AndAlso x.VERSION = aParentVersion.Value Select x
			For Each x In rndvLyLangQuery

				Dim newEntity As New RnD.Model.EF.RndvLyLang

				newEntity.LY = x.LY
				newEntity.VERSION = aCurrentVersion.Value
				newEntity.LANG_ID = x.LANG_ID
				newEntity.SHORT_DESC = x.SHORT_DESC

				Session.Context.RndvLyLang.Add(newEntity)

			Next
		End Sub

		''' <summary>
		''' The id selector of the parameter-value column a parameter group layout always holds.
		''' </summary>
		Private Const PHANTOM_COLUMN As String = "PHANTOM_COLUMN"

		Friend Sub InsertPhantomLayoutDetails(aLayout As LayoutFullDTO)
			If aLayout.LayoutType = LayoutType.ParameterGroupList Then
				' The column is detected by ComputedIdSelector, so an existing phantom column is
				' kept unchanged and never added twice.
				Dim phantomDetail = aLayout.LayoutDetails.Where(Function(x) x.ComputedIdSelector = PHANTOM_COLUMN).FirstOrDefault
				If phantomDetail Is Nothing Then
					phantomDetail = New LayoutDetailDTO With {
						.ColumnID = EnumExtensions.GetDescription(LayoutColumnId.Parameter) & "@PHANTOM_COLUMN",
						.ColumnType = EnumExtensions.GetDescription(LayoutColumnType.Parameter) & "@PARAMETER_VALUE",
						.ColumnTypeDescription = "PARAMETER_VALUE",
						.DisplayWidth = 200D,
						.DisplayTitle = " ",
						.Sequence = 0D,
						.Layout = aLayout.ID.Value,
						.LayoutVersion = aLayout.ObjectVersion.Value
					}

					' The new detail has Sequence 0 and OrderBy is stable, so it ends up after any
					' other sequence-0 details and before all higher ones.
					Dim detailList = aLayout.LayoutDetails.ToList
					detailList.Add(phantomDetail)
					aLayout.LayoutDetails = detailList.OrderBy(Function(x) x.Sequence)
				End If
			End If
		End Sub

	End Class
End Namespace
