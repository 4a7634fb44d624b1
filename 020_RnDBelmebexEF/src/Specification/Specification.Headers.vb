Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common.Validation.Rules
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
Partial Public Class Specification
    Inherits BusinessLayer.EF.Base.BusinessObject
    Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification

    Private Sub SetContextInformations(aReturnData As SpecificationHeaderDTO)
        ' SingleOrDefault throws if more than one context row exists for the same specification
        ' and version.
        Dim lSpContext As RndvSpContext = Session.Context.RndvSpContext.Where(Function(x) x.SP = aReturnData.ID.Value AndAlso x.SP_VERSION = aReturnData.Version.Value).SingleOrDefault()
        Dim lSpecification As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aReturnData.ID, aReturnData.Version)

        ' Without a context row, neither the keys nor any descriptions are set.
        If lSpContext Is Nothing Then Return

        aReturnData.ContextKey1 = lSpContext.SP_KEY1
        aReturnData.ContextKey2 = lSpContext.SP_KEY2
        aReturnData.ContextKey3 = lSpContext.SP_KEY3
        aReturnData.ContextKey4 = lSpContext.SP_KEY4
        aReturnData.ContextKey5 = lSpContext.SP_KEY5

        If lSpecification.RndvContext IsNot Nothing Then
            aReturnData.ContextDescription = lSpecification.RndvContext.DESCRIPTION

            ' Context details map to keys 1 to 5 by position, and filling stops at the first
            ' missing detail. With three details, descriptions 1 to 3 are set and 4 and 5 stay as
            ' they were.
            Dim lContextDetail As RndvContextDetails = lSpecification.RndvContext.RndvContextDetails.ElementAtOrDefault(0)
            If lContextDetail Is Nothing Then Return
            aReturnData.ContextKey1Description = lContextDetail.DESCRIPTION

            lContextDetail = lSpecification.RndvContext.RndvContextDetails.ElementAtOrDefault(1)
            If lContextDetail Is Nothing Then Return
            aReturnData.ContextKey2Description = lContextDetail.DESCRIPTION

            lContextDetail = lSpecification.RndvContext.RndvContextDetails.ElementAtOrDefault(2)
            If lContextDetail Is Nothing Then Return
            aReturnData.ContextKey3Description = lContextDetail.DESCRIPTION

            lContextDetail = lSpecification.RndvContext.RndvContextDetails.ElementAtOrDefault(3)
            If lContextDetail Is Nothing Then Return
            aReturnData.ContextKey4Description = lContextDetail.DESCRIPTION

            lContextDetail = lSpecification.RndvContext.RndvContextDetails.ElementAtOrDefault(4)
            If lContextDetail Is Nothing Then Return
            aReturnData.ContextKey5Description = lContextDetail.DESCRIPTION
        End If
    End Sub

#Region "Orchestration Methods"

    ''' <summary>
    ''' <para>If DynamicQueryHelper returns filtered OData, then each result should be verified and modified based on the existing logic -> except for Specification.Attributes, which are modified by calling Attributes.GetHeaders.</para>
    ''' <para>If DynamicQueryHelper returns the unfiltered list, then the result cannot be used as is, it needs to be filtered in all cases (for example with GetSuperiorCommodities method in parents.</para>
    ''' </summary>
    ''' <param name="aTaskFilters"></param>
    ''' <param name="aLayoutFields"></param>
    ''' <param name="aOrderBy"></param>
    ''' <param name="aSkip"></param>
    ''' <param name="aTake"></param>
    ''' <param name="aIncludeCount"></param>
    ''' <param name="workspaceIds"></param>
    ''' <returns>The specifications that meets the filter expression requirements,
    ''' with the attached attributes and plants filters</returns>
    ''' <remarks></remarks>
    Public Function GetHeaders(aTaskFilters As List(Of BusinessLayer.Interfaces.Model.TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False,
                               Optional workspaceIds As List(Of Decimal) = Nothing,
                               Optional aFilterExpression As String = Nothing,
                               Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of SpecificationFullDTO) Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetHeaders

        ' When workspace ids are given they replace every other filter: the caller's task filter
        ' list is emptied in place, and the filter expression and single workspace id are dropped.
        ' Ids 5 and 7 become UNIQUE_ID = 5 OR UNIQUE_ID = 7. A missing or empty list leaves all
        ' inputs unchanged.
        If workspaceIds IsNot Nothing AndAlso workspaceIds.Count > 0 Then
            aTaskFilters.Clear()
            aFilterExpression = Nothing
            aWorkspaceId = Nothing
            For Each id As Decimal In workspaceIds
                Dim lTask As New TaskFilterDTO() With {.TaskId = 0, .ColumnID = Common.Utils.GetPropertyName(Of RndvSp, Decimal)(Function(x) x.UNIQUE_ID),
                    .ColumnType = GetType(RndvSp).Name, .Operator = "=", .Logic = "OR", .Value = id.ToString(), .Field = Nothing, .ValueType = Nothing}
                aTaskFilters.Add(lTask)
            Next
        End If

        Dim lExpression As New BusinessLayer.EF.Task.Expression.Expression(aTaskFilters, aFilterExpression)

        Dim lModelSpec As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) = SpecificationAssembler.RndvSp_FullDto

        Dim lReturnData As ODataWrapper(Of SpecificationFullDTO)

        'Check for needed additional mappings: material number, material desc, attributes, etc
        Dim lLayoutHelperResult = BusinessLayer.EF.Layout.LayoutHelpers.AdditionalMappingFields(aLayoutFields)

        'Map attributes:
        MapAttributesFromLayout(lLayoutHelperResult.AttributeIds, lModelSpec)

        'Map info values:
        MapInfoFieldsFromLayout(lLayoutHelperResult.InfoFieldIds, lModelSpec)

        'Map Plants
        MapPlantsFromLayout(lModelSpec)

        'Map Material:
        MapMaterialFromLayout(lLayoutHelperResult.MaterialProperties, lModelSpec)

        'Map Material Attributes:
        MapMaterialAttributesFromLayout(lLayoutHelperResult.MaterialAttributeIds, lModelSpec)

        'in case of PreActive project check for salestext1,2 & PEDK values 
        Dim lContainsEffFrom As Boolean = BusinessLayer.EF.Layout.LayoutHelpers.ContainsProperty(aLayoutFields, EFFECTIVE_FROM, LayoutColumnType.DbColumn)

        Dim lTaskNeedsImplosion As Boolean = ImplosionTaskHelpers.TaskNeedsImplosion(aTaskFilters)
        Dim lBomImplosionDtos As New List(Of BillOfMaterialImplosionDTO)
        If (lTaskNeedsImplosion) Then
            ' Root filters with a blank value are skipped and stay in the filter list unchanged.
            ' Each other root filter is imploded through the bill of materials and then swapped
            ' for a filter on the imploded result.
            Dim lRootFilters As List(Of TaskFilterDTO) = ImplosionTaskHelpers.GetImplosionRootFilters(aTaskFilters)
            For Each lRootFilter As TaskFilterDTO In lRootFilters
                If String.IsNullOrWhiteSpace(lRootFilter.Value) Then
                    Continue For
                End If
                Dim lImplosionDto As BillOfMaterialImplosionDTO = BomImplosion.Implode(lRootFilter.Value, Nothing, False)
                ' The root value is kept on the implosion result so MapImplosionLevel can later
                ' match each returned header to the root it came from.
                lImplosionDto.RootSpecValue = lRootFilter.Value
                lBomImplosionDtos.Add(lImplosionDto)
                ImplosionTaskHelpers.ReplaceWithImplosionFilter(lRootFilter, lImplosionDto)
            Next

        End If

        ' Paging happens in this query, so the post-processing below only touches the rows of the
        ' returned page.
        lReturnData = DynamicQueryHelper.GetHeaders(Of RndvSp, SpecificationFullDTO)(lExpression, lModelSpec, aOrderBy, aSkip, aTake, Nothing, aIncludeCount, aWorkspaceId)

        For Each lHeader As SpecificationFullDTO In lReturnData.value

            'Now set the value list for info values
            If lHeader.InfoFields IsNot Nothing Then
                For Each lInfoField In lHeader.InfoFields
                    ' Each info field gets a new empty value list, which replaces any list the
                    ' mapping may have filled.
                    lInfoField.ValueList = New ValueList(Of ValueListBaseDTO)()
                Next
            End If

            'the maximun value of the PED List for the allowed LifeCycle Status is mapped if lifecycle status is either at least in mode prepare for release and the Effective From of the project is NULL (nothing)
            If lContainsEffFrom Then
                ' PreActiveStatus is only computed when the layout contains the EffectiveFrom
                ' column. Otherwise it keeps its default value and no PED limits are set.
                lHeader.PreActiveStatus = IsPreActiveStatus(lHeader.LifeCycle, lHeader.LifeCycleVersion, lHeader.Status)

                If lHeader.PreActiveStatus Then
                    SetPEDLimits(lHeader)
                End If
            End If

            If lHeader.Attributes IsNot Nothing Then
                lHeader.Attributes = SpecificationAttributes.FormatAttributeValues(lHeader.Attributes.ToList())
            End If

            If (lTaskNeedsImplosion) Then
                ImplosionTaskHelpers.MapImplosionLevel(lHeader, lBomImplosionDtos)
            End If
        Next

        Return lReturnData
    End Function

#End Region
End Class
End Namespace
