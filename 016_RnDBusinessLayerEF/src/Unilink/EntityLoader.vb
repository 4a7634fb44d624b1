' Loads one Unilink entity (a sample, parameter group, parameter, method, method cell, info card,
' info field or request) by key/value filters and returns it as a full DTO. Each public method
' first checks that some filter was given. It then passes the filters and any parent keys to a
' dedicated entity loader over the shared ObjectContext and maps the entity it gets back with
' CustomMapper. If no entity matches, the method returns Nothing. The request-scoped sample
' overload rewrites its property filters through a resolver before it delegates to the plain
' sample overload.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Unilink
Imports System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.Interfaces
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders
Imports RnD.BusinessLayer.EF.Unilink.FilterResolvers
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Common.Diagnostics

Namespace Unilink

	Public Class EntityLoader
		Inherits BusinessObject
		Implements IEntityLoader


		''' <summary>
		''' Taken from the session once in the constructor, so every entity loader and the sample
		''' filter resolver query through the same context as the session.
		''' </summary>
		Private _mObjectContext As ObjectContext


		Public Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
			' The cast needs Session.Context to implement IObjectContextAdapter, as an EF
			' DbContext does; any other context type makes construction throw
			' InvalidCastException.
			_mObjectContext = CType(Session.Context, IObjectContextAdapter).ObjectContext
		End Sub

#Region "Samples"

		''' <summary>
		''' Either filter dictionary may be null or empty, but not both at once.
		''' </summary>
		Public Function LoadSample(aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String)) As SampleFullDTO Implements IEntityLoader.LoadSample

			CheckFilterPresence(aPropertyFilters, aAttributeFilters)

			'Load sample
			Dim lSampleEntity As SampleSequenceRecord = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.SampleEntityLoader(_mObjectContext, aPropertyFilters, aAttributeFilters).GetEntity()

			' A sample that doesn't match is reported as Nothing rather than as an exception, so
			' callers must check the result for Nothing; the other loaders follow the same rule.
			If lSampleEntity Is Nothing Then
				Return Nothing
			End If

			Dim lSampleDTO As New SampleFullDTO()

			'Map from Sample to SampleDTO
			CustomMapper.Map(lSampleEntity, lSampleDTO)

			Return lSampleDTO

		End Function

		''' <summary>
		''' Unlike the two-argument overload, this one needs property filters; attribute filters
		''' alone fail the check before the resolver runs.
		''' </summary>
		Public Function LoadSample(aPropertyFilters As Dictionary(Of String, String), aAtttributeFilters As Dictionary(Of String, String), aRequest As RequestFullDTO) As SampleFullDTO Implements IEntityLoader.LoadSample

			CheckPropertiesFilterPresence(aPropertyFilters)

			' The resolver gets the request's ID and sample collection and returns the filters to
			' use, or Nothing when it cannot resolve them. A null aRequest, or an ID with no
			' value, throws here. Reassigning the ByVal parameter doesn't change the caller's
			' variable.
			aPropertyFilters = New SamplePropertyFilterResolver(_mObjectContext, aPropertyFilters, aRequest.ID.Value).RezolveFiltering(aRequest.Samples)

			If aPropertyFilters IsNot Nothing Then

				' The delegated call runs CheckFilterPresence again on the resolved filters, so an
				' empty resolved dictionary with no attribute filters still throws
				' BusinessException.
				Return LoadSample(aPropertyFilters, aAtttributeFilters)

			Else

				' Nothing from the resolver is treated like a missing sample, not as an error.
				Return Nothing

			End If

		End Function

#End Region

#Region "Parameter Groups"

		''' <summary>
		''' Only property filters are accepted here, so they alone must be non-empty. aSampleId
		''' limits the search to one sample's parameter groups.
		''' </summary>
		Public Function LoadParameterGroup(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal) As ParameterGroupFullDTO Implements IEntityLoader.LoadParameterGroup

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lParameterGroupEntity As RndvScPg = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.ParameterGroupEntityLoader(_mObjectContext, aPropertyFilters, aSampleId).GetEntity()

			If lParameterGroupEntity Is Nothing Then
				Return Nothing
			End If

			Dim lParameterGroupDTO As New ParameterGroupFullDTO()

			CustomMapper.Map(lParameterGroupEntity, lParameterGroupDTO)

			Return lParameterGroupDTO

		End Function

#End Region

#Region "Parameters"

		''' <summary>
		''' The group id and node are nullable and reach the loader unchanged; how Nothing narrows
		''' the search is up to ParameterEntityLoader.
		''' </summary>
		Public Function LoadParameter(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?) As ParameterFullDTO Implements IEntityLoader.LoadParameter

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lParameterEntity As RndvScPa = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.ParameterEntityLoader(_mObjectContext, aPropertyFilters, aSampleId, aParameterGroupId, aParameterGroupNode).GetEntity()

			If lParameterEntity Is Nothing Then
				Return Nothing
			End If

			Dim lParameterDTO As New ParameterFullDTO()

			CustomMapper.Map(lParameterEntity, lParameterDTO)

			Return lParameterDTO

		End Function

#End Region

#Region "Methods"

		''' <summary>
		''' The parent keys are passed top-down: sample, then parameter group id/node, then
		''' parameter id/node, all forwarded unchanged to MethodEntityLoader.
		''' </summary>
		Public Function LoadMethod(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) As MethodFullDTO Implements IEntityLoader.LoadMethod

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lMethodEntity As RndvScMe = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.MethodEntityLoader(_mObjectContext, aPropertyFilters, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode).GetEntity()

			If lMethodEntity Is Nothing Then
				Return Nothing
			End If

			Dim lMethodDTO As New MethodFullDTO()

			CustomMapper.Map(lMethodEntity, lMethodDTO)

			Return lMethodDTO

		End Function

		''' <summary>
		''' Unlike the nullable parent keys, the method id and node are required Decimals, so a cell
		''' is always looked up under a specific method.
		''' </summary>
		Public Function LoadMethodCell(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal, aMethodNode As Decimal) As MethodCellHeaderDTO Implements IEntityLoader.LoadMethodCell

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lEntity As RndvScMeCell = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.MethodCellEntityLoader(_mObjectContext, aPropertyFilters, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode).GetEntity()

			If lEntity Is Nothing Then
				Return Nothing
			End If

			Dim lDTO As New MethodCellHeaderDTO()

			CustomMapper.Map(lEntity, lDTO)

			Return lDTO

		End Function

#End Region

#Region "InfoCards"

		''' <summary>
		''' Sample-scoped card; the request-scoped twin below uses a different loader and entity
		''' type but maps to the same InfoFieldFullDTO-style full DTO.
		''' </summary>
		Public Function LoadInfoCardOfSample(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal) As InfoCardFullDTO Implements IEntityLoader.LoadInfoCardOfSample

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lEntity As RndvScIc = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.InfoCardOfSampleEntityLoader(_mObjectContext, aPropertyFilters, aSampleId).GetEntity()

			If lEntity Is Nothing Then
				Return Nothing
			End If

			Dim lDto As New InfoCardFullDTO()

			CustomMapper.Map(lEntity, lDto)

			Return lDto

		End Function

		''' <summary>
		''' Identical in flow to LoadInfoCardOfSample, only keyed by request id instead of sample
		''' id.
		''' </summary>
		Public Function LoadInfoCardOfRequest(aPropertyFilters As Dictionary(Of String, String), aRequestId As Decimal) As InfoCardFullDTO Implements IEntityLoader.LoadInfoCardOfRequest

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lEntity As RndvRqIc = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.InfoCardOfRequestEntityLoader(_mObjectContext, aPropertyFilters, aRequestId).GetEntity()

			If lEntity Is Nothing Then
				Return Nothing
			End If

			Dim lDto As New InfoCardFullDTO()

			CustomMapper.Map(lEntity, lDto)

			Return lDto

		End Function

#End Region

#Region "InfoFields"

		''' <summary>
		''' The info card id and node are optional and forwarded unchanged to narrow the field
		''' search.
		''' </summary>
		Public Function LoadInfoFieldOfSample(aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As InfoFieldFullDTO Implements IEntityLoader.LoadInfoFieldOfSample

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lEntity As RndvScIi = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.InfoFieldOfSampleEntityLoader(_mObjectContext, aPropertyFilters, aSampleId, aInfoCardId, aInfoCardNode).GetEntity()

			If lEntity Is Nothing Then
				Return Nothing
			End If

			Dim lDto As New InfoFieldFullDTO()

			' The cast makes the compiler pick the CustomMapper overload for InfoFieldDTO, so only
			' what that overload fills is set on the full DTO.
			CustomMapper.Map(lEntity, CType(lDto, InfoFieldDTO))

			Return lDto

		End Function

		Public Function LoadInfoFieldOfRequest(aPropertyFilters As Dictionary(Of String, String), aRequestId As Decimal, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As InfoFieldFullDTO Implements IEntityLoader.LoadInfoFieldOfRequest

			CheckFilterPresence(aPropertyFilters, Nothing)

			Dim lEntity As RndvRqIi = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.InfoFieldOfRequestEntityLoader(_mObjectContext, aPropertyFilters, aRequestId, aInfoCardId, aInfoCardNode).GetEntity()

			If lEntity Is Nothing Then
				Return Nothing
			End If

			Dim lDto As New InfoFieldFullDTO()

			' Same static-type cast as in LoadInfoFieldOfSample, for the same reason.
			CustomMapper.Map(lEntity, CType(lDto, InfoFieldDTO))

			Return lDto

		End Function

#End Region

#Region "Requests"

		''' <summary>
		''' Same filter rule as the two-argument LoadSample: at least one of the two dictionaries
		''' must hold an entry.
		''' </summary>
		Public Function LoadRequest(aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String)) As RequestFullDTO Implements IEntityLoader.LoadRequest

			CheckFilterPresence(aPropertyFilters, aAttributeFilters)

			'Load request
			Dim lRequestEntity As RequestRecord = New RnD.BusinessLayer.EF.Unilink.EntityLoaders.RequestEntityLoader(_mObjectContext,
																											  aPropertyFilters,
																											  aAttributeFilters).GetEntity()

			If lRequestEntity Is Nothing Then
				Return Nothing
			End If

			Dim lRequestDTO As New RequestFullDTO()

			'Map from Request to RequestDTO
			CustomMapper.Map(lRequestEntity, lRequestDTO)

			Return lRequestDTO

		End Function

#End Region

#Region "Filter presence checking"

		''' <summary>
		''' Null and empty count the same. For example, an empty property dictionary with null
		''' attribute filters throws, while one property entry with null attribute filters passes.
		''' </summary>
		Private Shared Sub CheckFilterPresence(aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String))

			If (aPropertyFilters Is Nothing OrElse aPropertyFilters.Count = 0) AndAlso (aAttributeFilters Is Nothing OrElse aAttributeFilters.Count = 0) Then
				Throw New BusinessException("At least one filter has to be specified in order to load Entities")
			End If

		End Sub

		''' <summary>
		''' Stricter variant used where attribute filters cannot stand in for property filters.
		''' </summary>
		Private Shared Sub CheckPropertiesFilterPresence(aPropertyFilters As Dictionary(Of String, String))

			If (aPropertyFilters Is Nothing OrElse aPropertyFilters.Count = 0) Then
				Throw New BusinessException("At least one filter has to be specified in order to load Entities")
			End If

		End Sub

#End Region

		''' <summary>
		''' Always throws. Each filter is shown as {Key: Value}, joined by ", " inside an outer pair
		''' of braces. The braces are passed as arguments so the format string needs no escaping.
		''' Example: entity "Sample" with A=1 and B=2 gives "Sample entity specified by filters:
		''' {{A: 1}, {B: 2}} not found in database." A null aFilters throws ArgumentNullException
		''' from Select instead.
		''' </summary>
		Private Shared Sub GenerateEntityNotFoundException(aEntityName As String, aFilters As Dictionary(Of String, String))
			Throw New BusinessException(String.Format("{0} entity specified by filters: {1}{2}{3} not found in database.", aEntityName, "{", String.Join(", ", aFilters.Select(Function(x) String.Format("{0}{1}: {2}{3}", "{", x.Key, x.Value, "}"))), "}"))
		End Sub

		''' <summary>
		''' Reuses format slots {1} and {3} for both brace pairs, and a null dictionary is shown as
		''' "-". Example: property filters A=1 with null attribute filters gives "...property
		''' filters: {{A: 1}} and attribute filters: {-} not found in database."
		''' </summary>
		Private Shared Sub GenerateEntityNotFoundException(aEntityName As String, aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String))
			Throw New BusinessException(String.Format("{0} entity specified by property filters: {1}{2}{3} and attribute filters: {1}{4}{3} not found in database.", aEntityName, "{", If(aPropertyFilters IsNot Nothing, String.Join(", ", aPropertyFilters.Select(Function(x) String.Format("{0}{1}: {2}{3}", "{", x.Key, x.Value, "}"))), "-"), "}", If(aAttributeFilters IsNot Nothing, String.Join(", ", aAttributeFilters.Select(Function(x) String.Format("{0}{1}: {2}{3}", "{", x.Key, x.Value, "}"))), "-")))
		End Sub

	End Class

End Namespace
