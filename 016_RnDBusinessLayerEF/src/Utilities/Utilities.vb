' Provides lookups over the session's data context: unit lists, time- and count-based units, BOM
' usages, substance lookup by short description and a preference flag. The specification-based
' unit query first resolves the material through GetMaterialOfSpecification. It then builds Units
' and ToUnits lists, translating unit codes through a lazily created UnitPropertyHandler that
' shares this object's Session.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common
Imports RnD.Common.Enums


Namespace Utilities
	Public Class Utilities
		Inherits RnD.BusinessLayer.EF.Base.BusinessObject
		Implements IUtilities

#Region " constructors "

		Friend Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

#End Region '/constructors

#Region "Privates"

		Private mUnitPropertyHandler As Unit.UnitPropertyHandler = Nothing

		''' <summary>
		''' Builds the handler on first access and reuses the same instance for every later call on
		''' this object.
		''' </summary>
		Private ReadOnly Property UnitPropertyHandler() As Unit.UnitPropertyHandler
			Get
				If mUnitPropertyHandler Is Nothing Then
					mUnitPropertyHandler = New Unit.UnitPropertyHandler(Session)
				End If
				Return mUnitPropertyHandler
			End Get
		End Property
#End Region

#Region "Public Class Methods"

		Public Function GetUnits() As List(Of String) Implements IUtilities.GetUnits
			Dim activeUnits = Session.Context.RndvUnit.Select(Function(lUvunit) lUvunit.UNIT).ToList()
			' The blank entry at index 0 is added even when no units exist, so the list always has
			' at least one item.
			activeUnits.Insert(0, "")
			Return activeUnits.ToList()
		End Function
		''' <summary>
		''' Returns an empty SpecificationUnits, with Units and ToUnits unset, when there is no
		''' specification id, no material or empty MA_VALUE, or no location for a material that is
		''' not ELRIVEL.
		''' </summary>
		Public Function GetUnits(aSpecificationId As Decimal?, aLocationId As Decimal?) As SpecificationUnits Implements IUtilities.GetUnits


			Dim lReturnSpecificationUnits As New SpecificationUnits()

			If aSpecificationId.HasValue Then

				Dim lMaterial = GetMaterialOfSpecification(aSpecificationId.Value)
				If lMaterial Is Nothing OrElse String.IsNullOrEmpty(lMaterial.MA_VALUE) Then

					Return lReturnSpecificationUnits
				End If

				' ELRIVEL materials get the full unit list, and Units and ToUnits share that same list
				' instance.
				If lMaterial.MA_SOURCE = "ELRIVEL" Then

					Dim lUnits = GetUnits()
					Return New SpecificationUnits() With {.Units = lUnits, .ToUnits = lUnits}
				End If


				If aLocationId.HasValue Then

					lReturnSpecificationUnits.Units = New List(Of String)

					' Takes the first non-empty issue unit that is recorded for this material at
					' this location.
					Dim lUnit As String = Session.Context.RndvMaterialLo.Where(Function(x) x.MA = lMaterial.MA AndAlso x.LO = aLocationId.Value AndAlso Not String.IsNullOrEmpty(x.ISSUE_UOM)).Select(Function(x) x.ISSUE_UOM).FirstOrDefault()

					If lUnit IsNot Nothing Then
						lReturnSpecificationUnits.Units.Add(UnitPropertyHandler.GetTranslatedUnit(lUnit))
					End If

					' The base unit is added only when its main property is not already in the
					' list.
					If Not String.IsNullOrEmpty(lMaterial.BASE_UOM) AndAlso Not lReturnSpecificationUnits.Units.Contains(UnitPropertyHandler.GetUnitMainProperty(lMaterial.BASE_UOM)) Then
						lReturnSpecificationUnits.Units.Add(UnitPropertyHandler.GetTranslatedUnit(lMaterial.BASE_UOM))
					End If

					' The blank entry is added only when a unit was found. For example, no issue
					' unit and no BASE_UOM leaves Units empty.
					If lReturnSpecificationUnits.Units.Count > 0 Then
						lReturnSpecificationUnits.Units.Insert(0, "")
					End If

					' ToUnits is a copy, so adding BASE_TO_UNIT below does not change Units. An
					' issue unit plus a base unit gives Units ["", issue, base], and ToUnits may
					' add one more unit.
					lReturnSpecificationUnits.ToUnits = New List(Of String)(lReturnSpecificationUnits.Units)

					If Not String.IsNullOrEmpty(lMaterial.BASE_TO_UNIT) AndAlso Not lReturnSpecificationUnits.ToUnits.Contains(UnitPropertyHandler.GetUnitMainProperty(lMaterial.BASE_TO_UNIT)) Then
						lReturnSpecificationUnits.ToUnits.Add(UnitPropertyHandler.GetTranslatedUnit(lMaterial.BASE_TO_UNIT))
					End If
					Return lReturnSpecificationUnits

				End If
			End If

			Return lReturnSpecificationUnits



		End Function
		Public Function GetMaterialOfSpecification(aSpecId As Decimal) As RnD.Model.EF.RndvMaterial


			' Uses the first context row for the specification and returns its linked material.
			Dim lSpecContext = Session.Context.RndvSpContext.Where(Function(x) x.SP = aSpecId).FirstOrDefault()

			If lSpecContext Is Nothing Then

				Return Nothing
			End If

			Return lSpecContext.RndvMaterial
		End Function

		Public Function GetTimeAndCountBasedUnits() As List(Of String) Implements IUtilities.GetTimeAndCountBasedUnits

			' Unlike GetUnits, this list gets no leading blank entry.
			Return Session.Context.RndvUnit.Where(Function(lUvunit) lUvunit.UNIT_TP = "time" OrElse lUvunit.UNIT_TP = "count").Select(Function(lUvunit) lUvunit.UNIT).ToList()

		End Function

		Public Function GetBomUsages() As List(Of BomUsageDTO) Implements IUtilities.GetBomUsages

			Return Session.Context.RndvBomUsage.Select(Function(lUsage) New BomUsageDTO() With {.ID = lUsage.BOM_USAGE, .ShortDescription = lUsage.SHORT_DESC}).ToList

		End Function

		Public Function ValidateDescription(objecttype As Enums.ObjectType, shortdescription As String, Optional description As String = "") As ValidatedObjectDTO Implements IUtilities.ValidateDescription
			If objecttype = Enums.ObjectType.Substance Then
				' Matching is exact on SC_VALUE. For any other object type, or when there is no
				' match, the method returns Nothing.
				If Session.Context.RndvSc.Any(Function(sc) sc.SC_VALUE.Equals(shortdescription)) Then
					Return Session.Context.RndvSc.Where(Function(sc) sc.SC_VALUE.Equals(shortdescription)).Select(Function(sc) New ValidatedObjectDTO() With {.ID = sc.SC, .Version = 0, .ObjectType = Enums.ObjectType.Substance, .ShortDescription = sc.SC_VALUE, .Description = sc.DESCRIPTION}).First
				End If
			End If


			Return Nothing
		End Function

		Public Function GetAllowAnyPref() As Boolean Implements IUtilities.GetAllowAnyPref
			' Returns True only when the preference row exists and its value is exactly "1".
			Return Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_TP = "fef" AndAlso x.PREF_NAME = "EnableAllowAnyAssign")?.PREF_VALUE = "1"
		End Function


#End Region
	End Class
End Namespace
