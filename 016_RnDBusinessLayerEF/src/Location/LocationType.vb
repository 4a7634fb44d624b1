Imports System.Data.Entity
Imports System.Linq.Expressions
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Location
	Public Class LocationType
		Inherits Base.BusinessObject
		Implements ILocationType

		''' <summary>
		'''   Constructor
		''' </summary>
		''' <param name="aSession">Session</param>
		Sub New(aSession As Interfaces.ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		'''   Used to get empty Location Type (description, life cycle, characteristics etc.)
		''' </summary>
		''' <returns>Empty Location Type DTO</returns>
		Public Function GetEmpty() As LocationTypeDTO Implements ILocationType.GetEmpty
			Dim lLocationType = New LocationTypeDTO()
			Dim lLOType = New RndvLoType()

			' Each of these four lookups must find a row, because the assignments below read their
			' members without checking for Nothing.
			Dim DefinitionObject As RndvObjects = (From lDef In Me.Session.Context.RndvObjects Where lDef.OBJECT = 86 Select lDef).FirstOrDefault
			' The filter fixes SS_FROM, so the status read next is always the state with that
			' value.
			Dim LcTransition As RndvLcTr = (From lSs In Me.Session.Context.RndvLcTr _
				Where lSs.LC = DefinitionObject.DEF_LC AndAlso lSs.SS_FROM = 1000006D _
				Select lSs).FirstOrDefault
			Dim lStatus As RndvSs = (From lFlags In Me.Session.Context.RndvSs Where lFlags.SS = LcTransition.SS_FROM Select lFlags).FirstOrDefault
			Dim lLifeCycleEntity As RndvLc = (From lLifeCycle In Me.Session.Context.RndvLc _
				Where lLifeCycle.LC = DefinitionObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.TRUE _
				Select lLifeCycle).FirstOrDefault

			' An ID of zero marks the type as unsaved; Update sees it and draws a real ID from the
			' sequence.
			lLOType.LO_TYPE = 0D
			lLOType.ACTIVE = lStatus.ACTIVE
			lLOType.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
			lLOType.SS = lStatus.SS
			lLOType.LC = DefinitionObject.DEF_LC
			lLOType.LC_VERSION = lLifeCycleEntity.VERSION
			lLOType.LOG_HS = DefinitionObject.LOG_HS

			Common.CustomMapper.Map(lLOType, lLocationType)

			lLocationType.LifeCycleDescription = lLifeCycleEntity.DESCRIPTION

			Return lLocationType
		End Function

		''' <summary>
		'''   Used to get exact Location Type by its ID
		''' </summary>
		''' <param name="aId">Location Type ID</param>
		''' <returns>Location Type DTO with full hierarchy</returns>
		Public Function GetFull(aId As [Decimal]) As LocationTypeDTO Implements ILocationType.GetFull
			' Locations of every status are included, not only active ones.
			Return GetFilteredLocationType(aId, Function(x) x.LO_TYPE = aId)
		End Function

		''' <summary>
		'''   Used to get Location Type by its ID with active Locations
		''' </summary>
		''' <param name="aId">Location Type ID</param>
		''' <returns>Location Type DTO with full hierarchy</returns>
		Public Function GetFullWithActiveLocations(aId As [Decimal]) As LocationTypeDTO _
			Implements ILocationType.GetFullWithActiveLocations

			Return GetFilteredLocationType(aId, Function(x) x.LO_TYPE = aId AndAlso x.ACTIVE = NullableBool.TRUE)
		End Function

		''' <summary>
		'''  Used to list all Location Type headers
		''' </summary>
		''' <returns>List of all Location Types DTOs (header)</returns>
		Public Function GetHeaders() As IQueryable(Of LocationTypeDTO) Implements ILocationType.GetHeaders
			Return Me.Session.Context.RndvLoType.Select(Common.CustomMapper.RndvLoType_Dto).AsQueryable
		End Function

		''' <summary>
		'''   Used to get all active Location Type headers
		''' </summary>
		''' <returns>List of active Location Type DTOs (header)</returns>
		Public Function GetActiveHeaders() As IQueryable(Of LocationTypeDTO) Implements ILocationType.GetActiveHeaders
			Return GetHeaders().Where(Function(x) x.Active = NullableBool.TRUE)
		End Function

		''' <summary>
		'''   Used to get active Location Type headers by specified filter
		''' </summary>
		''' <returns>List of active Location Type DTOs (header)</returns>
		Public Function GetFilteredActiveHeaders(aFilter As [String], aSkip As Integer, aTake As Integer) As IQueryable(Of LocationTypeDTO) _
			Implements ILocationType.GetFilteredActiveHeaders
			' A null or empty filter becomes an empty string, which every description contains, so
			' it lists all active types. Both sides are lower-cased so the match ignores case.
			Dim LowerFilter As String = If(String.IsNullOrEmpty(aFilter), String.Empty, aFilter).ToLower
			' Entity Framework only accepts Skip on ordered input. Ordering by description also
			' keeps pages stable between calls, so aSkip=20, aTake=10 always returns rows 21 to
			' 30.
			Return (GetActiveHeaders().Where(Function(header) (header.Description.ToLower().Contains(LowerFilter)))).OrderBy(Function(x) x.Description) _
				.Skip(aSkip).Take(aTake)
		End Function

		''' <summary>
		'''   Used to update Location Type
		''' </summary>
		''' <param name="aNewLocationType">New Location Type</param>
		''' <param name="aOldLocationType">Old Location Type</param>
		Public Sub Update(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO) Implements ILocationType.Update
			Dim lComparisonResults As ComparisonResult
			Dim lOldLocationTypeEntity As LocationTypeDTO

			Dim lLocationTypeCompLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationTypeDTO))

			' ID must have a value; zero means a new record.
			If aNewLocationType.ID.Value = 0 Then
				aNewLocationType.ID = SequenceGenerator.GetSequence(Of RndvLoType)()
			Else
				Dim lLoTypeEntity = (From lLoType In Me.Session.Context.RndvLoType Where lLoType.LO_TYPE = aOldLocationType.ID Select lLoType).SingleOrDefault
				lOldLocationTypeEntity = New LocationTypeDTO()
				Common.CustomMapper.Map(lLoTypeEntity, lOldLocationTypeEntity)
			End If

			' The comparison is made against the old DTO the caller supplied. When nothing
			' differs, nothing is written.
			lComparisonResults = lLocationTypeCompLogic.Compare(aNewLocationType, aOldLocationType)

			If lComparisonResults.Differences.Any Then
				UpdateOrAddLocationTypeRecord(aNewLocationType, lComparisonResults, aOldLocationType)
			End If
		End Sub

		''' <summary>
		'''   Used to add new Location type or set Location type as updated for old one
		''' </summary>
		''' <param name="aNewLocationType">New <see cref="LocationTypeDTO" /></param>
		''' <param name="aComparisonResult">Comparison result <see cref="ComparisonResult" /></param>
		''' <param name="aOldLocationType">Old <see cref="LocationTypeDTO" /></param>
		Private Sub UpdateOrAddLocationTypeRecord(aNewLocationType As LocationTypeDTO, aComparisonResult As ComparisonResult, aOldLocationType As LocationTypeDTO)
			' A freshly drawn sequence ID is not found here, so new records take the insert path.
			Dim lLoTypeEntity As RndvLoType = Session.Context.RndvLoType.FindFast(Session.Context, aNewLocationType.ID)

			If (lLoTypeEntity Is Nothing) Then
				' An old ID of zero means there is no previous record, so it is audited as an
				' insert rather than an update.
				If aOldLocationType.ID = 0 Then
					InsertLocationType(aNewLocationType, Nothing)
				Else
					InsertLocationType(aNewLocationType, aOldLocationType)
				End If
			Else
				' Descriptions must be unique regardless of case. The record's own row is excluded
				' so it can keep its description.
				If (From lSameLoType In Me.Session.Context.RndvLoType _
					Where lSameLoType.DESCRIPTION.ToLower() = aNewLocationType.Description.ToLower() AndAlso lSameLoType.LO_TYPE <> aNewLocationType.ID _
					Select lSameLoType).Any Then _
					Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))

				lLoTypeEntity.TRANSFERRED = NullableBool.FALSE
				lLoTypeEntity.LAST_MODIFIED = DateTime.UtcNow
				UpdateLocationType(lLoTypeEntity, aComparisonResult)
			End If
		End Sub

		''' <summary>
		'''   Used to insert new Location type with or without old one
		''' </summary>
		''' <param name="aNewLocationType">New <see cref="LocationTypeDTO" /></param>
		''' <param name="aOldLocationType">Old <see cref="LocationTypeDTO" /></param>
		Private Sub InsertLocationType(aNewLocationType As LocationTypeDTO, Optional aOldLocationType As LocationTypeDTO = Nothing)
			Dim lNewLocationType = New RndvLoType
			Dim lOldLocationType = New RndvLoType

			' Whatever life cycle version the caller set is replaced by the currently active
			' version.
			Dim lActiveLcVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(aNewLocationType.LifeCycle, -1D)
			aNewLocationType.LifeCycleVersion = lActiveLcVersion

			Common.CustomMapper.Map(aNewLocationType, lNewLocationType)

			' This uniqueness rule matches the one on the update path.
			If (From lLoType In Me.Session.Context.RndvLoType _
				Where lLoType.DESCRIPTION.ToLower() = lNewLocationType.DESCRIPTION.ToLower() AndAlso lLoType.LO_TYPE <> lNewLocationType.LO_TYPE _
				Select lLoType).Any Then _
				Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))

			If aOldLocationType Is Nothing Then
				lNewLocationType.WHAT = What.InsertLo.ToString()
				lNewLocationType.LOG_HS = NullableBool.TRUE
			Else
				lNewLocationType.WHAT = What.UpdateLo.ToString()
				Common.CustomMapper.Map(aOldLocationType, lOldLocationType)
				lNewLocationType.SetAuditWhatDescription(lNewLocationType.WHAT, Session, lOldLocationType, Nothing)
			End If

			lNewLocationType.LAST_MODIFIED = DateTime.UtcNow
			lNewLocationType.GUID = Guid.NewGuid().ToString.ToUpper
			' The row is only added to the context; nothing in this class calls SaveChanges.
			Session.Context.RndvLoType.AddFast(Session.Context, lNewLocationType)
		End Sub

		''' <summary>
		'''   Used to update Location type
		''' </summary>
		''' <param name="aLocationTypeEntity">Location type entity to be updated</param>
		''' <param name="aComparisonResult">Comparison results between new and old Location type</param>
		Private Sub UpdateLocationType(aLocationTypeEntity As RndvLoType, aComparisonResult As ComparisonResult)
			Dim lOldEntity As New LocationTypeDTO

			' Only the properties that differ are copied onto the stored values. This keeps fields
			' the caller did not change from overwriting the entity.
			Common.CustomMapper.Map(aLocationTypeEntity, lOldEntity)
			aComparisonResult.SetObjectDifferenceOnly(lOldEntity)
			Common.CustomMapper.Map(lOldEntity, aLocationTypeEntity)

			aLocationTypeEntity.WHAT = What.UpdateLoCommit.ToString
		End Sub

		''' <summary>
		'''  Used to get filtered Location Type
		''' </summary>
		''' <returns>Location Type DTO</returns>
		Private Function GetFilteredLocationType(aId As [Decimal], aLocationsExpression As Expression(Of Func(Of RndvLo, Boolean))) As LocationTypeDTO
			' The locations query below is deferred and runs only when the type exists; an unknown
			' ID returns Nothing.
			Dim lLoType As RndvLoType = Me.Session.Context.RndvLoType.Where(Function(x) x.LO_TYPE = aId).FirstOrDefault
			Dim lLocationHeaders As IQueryable(Of LocationHeaderDTO) = Me.Session.Context.RndvLo.Where(aLocationsExpression).Select(Common.CustomMapper.RndvLo_Dto)

			If lLoType IsNot Nothing Then
				Dim lLoTypeDTO = New LocationTypeDTO

				Common.CustomMapper.Map(lLoType, lLoTypeDTO)

				lLoTypeDTO.Locations = (From x In lLocationHeaders Order By x.ShortDescription).ToList

				Return lLoTypeDTO
			End If

			Return Nothing
		End Function
	End Class
End Namespace
