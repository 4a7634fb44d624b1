' Manages regulation records through an Entity Framework session: it lists headers, builds a
' default new regulation, loads one with its translations and saves edits. UpdateRegulation is the
' save entry point. It gives new items a sequence ID and compares the new DTO with the old one
' using an object comparer. Record changes then go through UpdateRegulationRecord, which either
' inserts the regulation or applies only the changed fields. Translation changes are handled
' separately through MultiLanguage, and then the stored row is marked as not transferred and
' stamped in UTC.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums


Namespace Component
    Public Class Regulation
		Inherits RnD.BusinessLayer.EF.Base.BusinessObject
		Implements IRegulation

#Region " Constructors "

		Sub New(ByVal aSession As ISession(Of Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

#End Region ' Constructors

		Public Function GetHeaders() As System.Linq.IQueryable(Of RegulationDTO) Implements IRegulation.GetHeaders
			' No filter is applied, so every regulation row is returned in mapped form.
			Return (Session.Context.RndvReg.Select(CustomMapper.RndvReg_Dto)).AsQueryable()
		End Function

		Public Sub UpdateRegulation(aNewRegulation As RegulationDTO, aOldRegulation As RegulationDTO) Implements IRegulation.UpdateRegulation
			Dim lOldRegulation As RegulationDTO = aOldRegulation
			Dim lComparisonObject = BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(RegulationDTO))

			'first handle multilangual properties	
			Dim lNewObjectFlag = False
			' An ID of 0 marks a new item. For example, new ID 0 with old ID 0 receives a sequence
			' value, so the comparison below finds a difference and the record path inserts it as
			' an Insertion; if the old ID is nonzero instead, the same path records it as a Copy.
			If (aNewRegulation.ID.Value = 0) Then
				aNewRegulation.ID = SequenceGenerator.GetSequence(Of RnD.Model.EF.RndvReg)()
				lNewObjectFlag = True
			End If
			If Not lNewObjectFlag Then
				' The stored row is found by the old ID. If no row is found, the method falls
				' through to the normal save path.
				Dim lSsDb As Model.EF.RndvReg = Session.Context.RndvReg.Where(Function(lReg) lReg.REG = lOldRegulation.ID).SingleOrDefault()
				' A row whose ALLOW_MODIFY is anything other than Yes accepts only translation
				' changes. An edit that leaves translations unchanged raises ReadOnlyItem, and the
				' Return keeps any other field changes from being written.
				If lSsDb IsNot Nothing AndAlso Not (lSsDb.ALLOW_MODIFY = Common.Enums.AllowModify.Yes) Then
					Dim lCompare = lComparisonObject.Compare(aNewRegulation.Translations, lOldRegulation.Translations)
					If lCompare.Differences.Any Then
						MultiLanguage.UpdateTranslations(aNewRegulation)
						lSsDb.TRANSFERRED = Common.Enums.NullableBool.[False]
						lSsDb.LAST_MODIFIED = DateTime.UtcNow
					Else
						Throw New Common.Exceptions.BusinessException(GetTranslatedException("ReadOnlyItem"))
					End If
					Return
				End If
			End If

			Dim lRegComparisonResult As ComparisonResult = lComparisonObject.Compare(aNewRegulation, lOldRegulation)
			If lRegComparisonResult.Differences.Any Then
				UpdateRegulationRecord(aNewRegulation, lRegComparisonResult, lOldRegulation)
			End If

			Dim lComparisonResult As ComparisonResult = lComparisonObject.Compare(aNewRegulation.Translations, lOldRegulation.Translations)
			' A new item always gets its translations saved, even when they match the old DTO's
			' translations.
			If lComparisonResult.Differences.Any OrElse lNewObjectFlag Then
				' The row is looked up by the new ID, so for a new item it is the entity added
				' earlier in this same call.
				Dim lRegulation = Model.EF.ExtensionMethods.ExtensionMethods.FindFast(Session.Context.RndvReg, Session.Context, aNewRegulation.ID)

				MultiLanguage.UpdateTranslations(aNewRegulation)

				lRegulation.TRANSFERRED = Common.Enums.NullableBool.[False]
				lRegulation.LAST_MODIFIED = Date.UtcNow
			End If
		End Sub

		Public Function CreateRegulation() As RegulationDTO Implements IRegulation.CreateRegulation
			Dim lRegulation As New RegulationDTO()
			Dim lRegulationDb As New RnD.Model.EF.RndvReg()
			' The object definition with OBJECT = 81 supplies the default lifecycle and LOG_HS.
			' The lifecycle transition from status 1000006 names the status whose flags seed the
			' item, and the active lifecycle row supplies its version and description.
			Dim lDefObjectDb = Session.Context.RndvObjects.Where(Function(lDef) CInt(lDef.OBJECT) = 81).Select(Function(lDef) lDef).FirstOrDefault()
			Dim lSuplSupportDb = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lDefObjectDb.DEF_LC AndAlso lSs.SS_FROM = 1000006D).Select(Function(lSs) lSs).FirstOrDefault()
			Dim lFlagsDb As Model.EF.RndvSs = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lSuplSupportDb.SS_FROM).Select(Function(lFlags) lFlags).FirstOrDefault()
			Dim lLifeCycleDb = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = lDefObjectDb.DEF_LC And CInt(lLifeCycle.ACTIVE) = 1).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()


			' A REG of 0 makes UpdateRegulation treat the returned DTO as new. This entity is
			' never added to the context; it only feeds the mapper.
			lRegulationDb.REG = 0
			lRegulationDb.ACTIVE = lFlagsDb.ACTIVE
			lRegulationDb.ALLOW_MODIFY = lFlagsDb.ALLOW_MODIFY
			lRegulationDb.SS = lFlagsDb.SS
			lRegulationDb.LC = lDefObjectDb.DEF_LC
			lRegulationDb.LC_VERSION = lLifeCycleDb.VERSION
			lRegulationDb.LOG_HS = lDefObjectDb.LOG_HS

			CustomMapper.Map(lRegulationDb, lRegulation)

			lRegulation.LifeCycleDescription = lLifeCycleDb.DESCRIPTION


			Return lRegulation
		End Function


		''' <summary>
		''' Returns Nothing when no row has the ID. The loaded DTO is what callers later pass back
		''' as the old state to UpdateRegulation.
		''' </summary>
		Public Function GetFull(id As Decimal) As RegulationDTO Implements IRegulation.GetFull
			Dim lRegulationDb As Model.EF.RndvReg = Session.Context.RndvReg.Where(Function(x) x.REG = id).FirstOrDefault()

			If lRegulationDb IsNot Nothing Then
				Dim lRegulation As RegulationDTO = New RegulationDTO
				CustomMapper.Map(lRegulationDb, lRegulation)
				lRegulation.Translations = MultiLanguage.GetTranslations(lRegulation)
				lRegulation.LocalizableProperties = MultiLanguage.GetProperties(lRegulation)
				Return lRegulation
			Else
				Return Nothing
			End If
		End Function

		Private Sub UpdateRegulationRecord(aNewRegulation As RegulationDTO, aComparisonResult As ComparisonResult, aOldRegulation As RegulationDTO)
			Dim lRegulation As Model.EF.RndvReg = Model.EF.ExtensionMethods.ExtensionMethods.FindFast(Session.Context.RndvReg, Session.Context, aNewRegulation.ID)

			' If the row is not found, the item is inserted: an old ID of 0 means a fresh
			' insertion, and any other old ID means a copy of that regulation.
			If lRegulation Is Nothing Then
				If aOldRegulation.ID = 0 Then
					InsertRegulation(aNewRegulation)
				Else
					InsertRegulation(aNewRegulation, aOldRegulation)
				End If
			Else
				UpdateRegulation(lRegulation, aComparisonResult)
			End If
		End Sub

		Private Sub UpdateRegulation(aRegulation As Model.EF.RndvReg, aComparisonResult As ComparisonResult)
			Dim lRegulation = New RegulationDTO()
			' The stored row goes to a DTO, receives only the properties the comparison found
			' different, and is mapped back, so fields the caller left unchanged keep their stored
			' values.
			CustomMapper.Map(aRegulation, lRegulation)

			BusinessLayer.EF.ExtensionMethods.ExtensionMethods.SetObjectDifferenceOnly(aComparisonResult, lRegulation)
			CustomMapper.Map(lRegulation, aRegulation)

			aRegulation.LAST_MODIFIED = Date.UtcNow
			aRegulation.TRANSFERRED = Common.Enums.NullableBool.[False]
			aRegulation.WHAT = Common.Enums.What.Modification.ToString()

			Session.Context.Entry(aRegulation).CurrentValues.SetValues(aRegulation)
		End Sub

		Private Sub InsertRegulation(aNewRegulation As RegulationDTO, Optional aOldRegulation As RegulationDTO = Nothing)
			Dim lRegulationDb As New RnD.Model.EF.RndvReg()
			CustomMapper.Map(aNewRegulation, lRegulationDb)
			Dim lDefObjectDb = Session.Context.RndvObjects.Where(Function(lDef) CInt(lDef.OBJECT) = 81).Select(Function(lDef) lDef).FirstOrDefault()
			Dim lSuplSupportDb = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lDefObjectDb.DEF_LC AndAlso lSs.SS_FROM = 1000006D).Select(Function(lSs) lSs).FirstOrDefault()
			Dim lFlagsDb = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lSuplSupportDb.SS_FROM).Select(Function(lFlags) lFlags).FirstOrDefault()
			lRegulationDb.ALLOW_MODIFY = lFlagsDb.ALLOW_MODIFY
			lRegulationDb.ACTIVE = lFlagsDb.ACTIVE
			lRegulationDb.SS = lFlagsDb.SS
			Dim lLcDbVersion As Decimal = VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(lRegulationDb.LC, -1D)
			lRegulationDb.LC_VERSION = lLcDbVersion

			' Without an old regulation the audit WHAT is Insertion. With one it is Copy, and an
			' audit description is built from the old values mapped into a scratch entity.
			If aOldRegulation Is Nothing Then
				lRegulationDb.WHAT = Common.Enums.What.Insertion.ToString()
			Else
				Dim lOldRegulationDb = New RnD.Model.EF.RndvReg()
				CustomMapper.Map(aOldRegulation, lOldRegulationDb)
				lRegulationDb.WHAT = Common.Enums.What.Copy.ToString()
				BusinessLayer.EF.ExtensionMethods.ExtensionMethods.SetAuditWhatDescription(lRegulationDb, lRegulationDb.WHAT, Session, lOldRegulationDb, Nothing)
			End If

			' Short descriptions must be unique regardless of case among other regulations; for
			' example, inserting "ABC" when "abc" exists raises SameObjectShortDesc. The REG
			' comparison excludes the row's own ID.
			Dim lDuplicates = Session.Context.RndvReg.Where(Function(lReg) lReg.SHORT_DESC.ToLower() = lRegulationDb.SHORT_DESC.ToLower() AndAlso lReg.REG <> lRegulationDb.REG).Select(Function(lReg) lReg)

			If lDuplicates.Any() Then
				Throw New Common.Exceptions.BusinessException(GetTranslatedException("SameObjectShortDesc"))
			End If

			lRegulationDb.LAST_MODIFIED = Date.UtcNow
			' LOG_HS is forced to True on insert, whereas CreateRegulation copies it from the
			' object definition.
			lRegulationDb.LOG_HS = Common.Enums.NullableBool.[True]

			Model.EF.ExtensionMethods.ExtensionMethods.AddFast(Session.Context.RndvReg, Session.Context, lRegulationDb)
		End Sub
	End Class
End Namespace
