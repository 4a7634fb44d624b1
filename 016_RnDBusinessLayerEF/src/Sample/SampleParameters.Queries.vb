' Reads a sample's parameters for display: header rows come from a sample view and, in the list
' form, each one is filled in with its methods, specs, documents and attributes by calling the
' sibling helpers once per parameter. The single-parameter GetAll reuses the group's header query
' and picks one row in memory. GetFull wraps that lookup and adds a flag for layout-based
' attributes. Re-analysis rows come from a separate view and go through the spec helper only when
' at least one exists.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Generic
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Customizations
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces.Backdoor
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports System.Globalization

Namespace Sample
Partial Public Class SampleParameters
	Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
	Implements ISampleParameters

	Public Function GetMixedParameters(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?) As IEnumerable(Of MixedParameterDTO) Implements ISampleParameters.GetMixedParameters
		' A missing group raises a translated business error instead of returning an empty
		' sequence.
		Dim lDbRndvScPg = Session.Context.RndvScPg.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode)
		If lDbRndvScPg Is Nothing Then
			Throw New BusinessException(GetTranslatedException("NoParameterGroup"))
		End If

		' Parameters come from the group's navigation collection and are sorted by node, so
		' repeated parameters keep a stable order.
		Return lDbRndvScPg.RndvScPa.OrderBy(Function(lUvscpa) lUvscpa.PANODE).Select(CustomMapper.RndvScPa_MxDtoCompiled)
	End Function

	Public Overloads Function GetAll(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, Optional aIncludeMethodCells As Boolean = True, Optional aMethodLayoutFields As List(Of String) = Nothing) As IEnumerable(Of ParameterFullDTO) Implements ISampleParameters.GetAll
		' ToList materialises the headers before mapping, so the per-parameter helper calls below
		' work on in-memory objects rather than an open query.
		Dim lParameters = AutoMapper.Mapper.Map(Of List(Of ParameterHeaderDTO), List(Of ParameterFullDTO))(GetHeaders(aSampleCode, aParameterGroup, aParameterGroupNode).ToList)
		Dim lFullLoader As New UserNameLoader(Session)
		For Each lParameter In lParameters
			Dim lL As ParameterFullDTO = lParameter
			Dim lPH As ParameterHeaderDTO = lParameter
			lFullLoader.Load(lParameter)

			lPH.Unit = UnitPropertyHandler.GetTranslatedUnit(lPH.Unit)
			lParameter.Methods = Methods.GetAll(lPH.SampleId, lPH.ParameterGroup, lPH.ParameterGroupNode, lPH.Parameter, lPH.ParameterNode, aIncludeMethodCells, aMethodLayoutFields)
			' This overload leaves AllSpecs empty; only the single-parameter GetAll fills it
			' through GetSpecHeaders.
			lParameter.AllSpecs = New List(Of SpecSetDTO)
			lParameter.Specs = SampleParameterSpecs.GetHeader(lPH.SampleId, lPH.ParameterGroup, lPH.ParameterGroupNode, lPH.Parameter, lPH.ParameterNode, lPH.Format)
			lParameter.Documents = Documents.GetDocuments(lPH.SampleId, lPH.ParameterGroup, lPH.ParameterGroupNode, lPH.Parameter, lPH.ParameterNode)
			' Only documents accepted by IsDocumentTypeMatch count, so HasDocuments can be False
			' even when Documents has items.
			lParameter.HasDocuments = lParameter.Documents.Any(AddressOf IsDocumentTypeMatch)
			' Access rights are not loaded here, so the list starts empty.
			lParameter.AccessRights = New List(Of AccessRightDTO)
			' The key values are checked before they are converted to plain decimals for
			' Attributes.GetAll.
			Utils.CheckNullable(lL.ParameterGroup, lL.SampleId, lL.Parameter, lL.ParameterNode)
			lParameter.Attributes = Attributes.GetAll(Convert.ToDecimal(lPH.SampleId, CultureInfo.InvariantCulture), Convert.ToDecimal(lPH.ParameterGroup, CultureInfo.InvariantCulture), Convert.ToDecimal(lPH.ParameterGroupNode, CultureInfo.InvariantCulture), Convert.ToDecimal(lPH.Parameter, CultureInfo.InvariantCulture), Convert.ToDecimal(lPH.ParameterNode, CultureInfo.InvariantCulture))
		Next

		' The list is already in memory, so any further query operators on the result run as LINQ
		' to Objects.
		Return lParameters.AsQueryable
	End Function

	Public Overloads Function GetAll(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As ParameterFullDTO Implements ISampleParameters.GetAll
		' Every header of the group is fetched, and the first row whose parameter and node match
		' is kept. Both aParameter and aParameterNode are read through .Value, so both must be
		' supplied.
		Dim lParameter = AutoMapper.Mapper.Map(Of ParameterHeaderDTO, ParameterFullDTO)(GetHeaders(aSampleCode, aParameterGroup, aParameterGroupNode).
																	 FirstOrDefault(Function(aX) aX.Parameter.Value = aParameter.Value AndAlso aX.ParameterNode.Value = aParameterNode.Value))
		If lParameter Is Nothing Then
			Return Nothing
		End If
		' Unlike the list overload, method cells are always included and no layout field filter is
		' applied. User names, units, documents and attributes are not loaded here.
		lParameter.Methods = Methods.GetAll(lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode, True, Nothing)
		lParameter.AllSpecs = SampleParameterSpecs.GetSpecHeaders(lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode)
		lParameter.Specs = SampleParameterSpecs.GetHeader(lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode, lParameter.Format)
		Return lParameter
	End Function

	Public Function GetFull(aParameter As ParameterFullDTO) As ParameterFullDTO
		Dim lReturnedParameter As ParameterFullDTO = Nothing
		If aParameter IsNot Nothing Then
			lReturnedParameter = GetAll(aParameter.SampleId, aParameter.ParameterGroup, aParameter.ParameterGroupNode, aParameter.Parameter, aParameter.ParameterNode)
			If lReturnedParameter IsNot Nothing Then
				' The flag is computed from the caller's DTO, not the reloaded one, using the
				' Parameters and Attributes preference flags combined with Or.
				lReturnedParameter.HasAttributes = Attributes.HasLayoutBasedAttributes(aParameter, Preferences.Parameters Or Preferences.Attributes)
			End If
		End If
		Return lReturnedParameter
	End Function

	Public Function GetParameterReAnalysis(aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal) As List(Of ParameterHeaderDTO) Implements ISampleParameters.GetParameterReAnalysis
		' The filter uses all five key parts, so only re-analysis rows for exactly this parameter
		' instance are returned.
		Dim lReAnalysisParameters = Session.Context.RndvRScPa.
							Where(Function(lScPa) lScPa.SC = aSampleId AndAlso lScPa.PG = aParameterGroupId AndAlso lScPa.PGNODE = aParameterGroupNode AndAlso lScPa.PA = aParameterId AndAlso lScPa.PANODE = aParameterNode).
							Select(CustomMapper.RndvRScPa_HeaderDto).ToList()
		For Each lParameter In lReAnalysisParameters
			Dim lPH As ParameterHeaderDTO = lParameter
			Dim lHeadersLoader As New UserNameLoader(Session)
			lHeadersLoader.Load(lParameter)
			lPH.Unit = UnitPropertyHandler.GetTranslatedUnit(lPH.Unit)
		Next

		' Spec evaluation runs only when there are rows; otherwise the same empty list is
		' returned.
		If lReAnalysisParameters.Count > 0 Then
			Return SampleParameterSpecs.GetReanalysisValuesFromSpec(lReAnalysisParameters)
		Else
			Return lReAnalysisParameters
		End If
	End Function
End Class

End Namespace
