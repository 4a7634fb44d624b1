' Reads, creates and saves unit records through UnitDTO objects mapped by CustomMapper. CreateUnit
' returns an unsaved DTO with Id 0. UpdateUnit takes the edited DTO and the original, gives a zero
' Id a sequence value and compares the two. It then either inserts a new RndvUnit or copies only
' the changed members onto the stored one. Translations are compared and saved separately, and
' language rows left blank are deleted afterwards.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.Unit
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces


Namespace Unit
Public Class Unit
	Inherits BusinessObject
	Implements IUnit


	Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
		MyBase.New(aSession)
	End Sub

	Public Function GetHeaders() As IQueryable(Of UnitDTO) Implements IUnit.GetHeaders

		Return Me.Session.Context.RndvUnit.Select(CustomMapper.RndvUnit_Dto).AsQueryable()

	End Function

	''' <summary>
	''' Returns Nothing when no unit matches aId; otherwise the mapped DTO also carries its
	''' translations and its list of localizable properties.
	''' </summary>
	Public Function GetFull(aId As Decimal?) As UnitDTO Implements IUnit.GetFull

		Dim lUnit As RndvUnit = Me.Session.Context.RndvUnit.FindFast(Me.Session.Context, aId)

		If lUnit IsNot Nothing Then

			Dim lUnitDTO As New UnitDTO

			CustomMapper.Map(lUnit, lUnitDTO)

			lUnitDTO.Translations = MultiLanguage.GetTranslations(lUnitDTO)
			lUnitDTO.LocalizableProperties = MultiLanguage.GetProperties(lUnitDTO)

			Return lUnitDTO

		End If
		Return Nothing
	End Function

	Public Function CreateUnit() As UnitDTO Implements IUnit.CreateUnit

		Dim result As New UnitDTO
		Dim lDb As New RndvUnit
		' LOG_HS comes from the object definition row with OBJECT 126, and if that row is missing,
		' history logging defaults to Yes, as it does in InsertUnit.
		Dim LObject = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = 126 Select lDef).FirstOrDefault()

		' UpdateUnit later reads Id 0 as a new unit, and the conversion factor starts at 1.
		lDb.UNIT_ID = 0
		lDb.CONV_FACTOR = 1

		CustomMapper.Map(lDb, result)

		result.LogHistory = If(LObject IsNot Nothing, LObject.LOG_HS, NullableBool.Yes)

		Return result

	End Function
	Public Sub UpdateUnit(aNewUnit As UnitDTO, aOldUnit As UnitDTO) Implements IUnit.UpdateUnit

		Dim lCompareLogic As CompareLogic
		Dim lResult As ComparisonResult
		Dim lResultTranslations As ComparisonResult
		Dim lToInsert As Boolean = False

		lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(UnitDTO))

		' Only the new DTO receives the sequence value, and aOldUnit keeps Id 0, which
		' UpdateUnitRecord uses to choose insertion.
		If aNewUnit.Id.Value = 0 Then
			aNewUnit.Id = SequenceGenerator.GetSequence(Of RndvUnit)()
			lToInsert = True
		End If

		lResult = lCompareLogic.Compare(aNewUnit, aOldUnit)

		If lResult.Differences.Any() Then
			UpdateUnitRecord(aNewUnit, lResult, aOldUnit)
		End If

		lResultTranslations = lCompareLogic.Compare(aNewUnit.Translations, aOldUnit.Translations)

		If lResultTranslations.Differences.Any() Then
			MultiLanguage.UpdateTranslations(aNewUnit)
		End If

		' A blank value for any localized property removes that language's whole RndvUnitLang row
		' for this unit, after the translation save above.
		For Each Translation In aNewUnit.Translations
			For Each lProp In Translation.LocalizedProperties
				If String.IsNullOrWhiteSpace(lProp.Value) Then
					Dim lLang = Session.Context.RndvUnitLang.FirstOrDefault(Function(x) x.UNIT_ID = aNewUnit.Id.Value AndAlso x.LANG_ID = Translation.LanguageId)

					If lLang IsNot Nothing Then
						Session.Context.RndvUnitLang.RemoveFast(Session.Context, lLang)
					End If

				End If
			Next

		Next

	End Sub

	Private Sub UpdateUnitRecord(ByVal aNewUnit As UnitDTO, ByVal aComparisonResult As ComparisonResult, ByVal aOldUnit As UnitDTO)

		Dim lDb As RndvUnit = Me.Session.Context.RndvUnit.FindFast(Me.Session.Context, aNewUnit.Id)

		' A record is inserted only when none is stored and the old DTO was new; otherwise the
		' found record is patched.
		If lDb Is Nothing AndAlso aOldUnit.Id = 0 Then
			InsertUnit(aNewUnit)
		Else
			UpdateUnit(lDb, aComparisonResult)
		End If

	End Sub

	''' <summary>
	''' The entity goes through a DTO and back so that only members listed as differences overwrite
	''' it; for example, if only the name changed, CONV_FACTOR keeps its stored value.
	''' </summary>
	Private Sub UpdateUnit(ByVal aUnit As RndvUnit, ByVal aComparisonResult As ComparisonResult)

		Dim lMappedObject As New UnitDTO

		CustomMapper.Map(aUnit, lMappedObject)

		aComparisonResult.SetObjectDifferenceOnly(lMappedObject)

		CustomMapper.Map(lMappedObject, aUnit)

		aUnit.WHAT = What.Update.ToString
		Session.Context.Entry(aUnit).CurrentValues.SetValues(aUnit)

	End Sub


	Private Sub InsertUnit(ByVal aNewUnit As UnitDTO)

		Dim Record As New RndvUnit

		CustomMapper.Map(aNewUnit, Record)

		Dim LObject = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = 126 Select lDef).FirstOrDefault()

		' Unit names must be unique regardless of case, apart from this record's own id, and a
		' duplicate throws a translated BusinessException before anything is added.
		If (From lUnit In Session.Context.RndvUnit Where lUnit.UNIT.ToLower() = Record.UNIT.ToLower() AndAlso lUnit.UNIT_ID <> Record.UNIT_ID Select lUnit).Any() Then
			Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
		End If

		Record.WHAT = What.Insert.ToString
		Record.LOG_HS = If(LObject IsNot Nothing, LObject.LOG_HS, NullableBool.Yes)
		Session.Context.RndvUnit.AddFast(Me.Session.Context, Record)
	End Sub

End Class
End Namespace
