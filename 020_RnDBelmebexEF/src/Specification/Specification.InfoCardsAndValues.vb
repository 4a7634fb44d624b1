Option Strict Off
Imports RnD.BoDL
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Handlers
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Interfaces.Language
Imports RnD.CustomizationLayer.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification
Imports RnD.Belmebex.EF.Specification.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Common
Imports System.Web.Http
Imports System.Collections.Generic
Imports System.Data.Entity

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification


#Region "Fields"

#End Region

#Region "Methods"

    'Load lifecycle from the db and cache it in static dictionary.
    Private Sub GetStatusesBeforeTheActive(aLcId As Decimal, aLcVersion As Decimal, ByRef aStatuses As List(Of decimal?))
        ' The key is the two numbers joined as text with a separator: lifecycle 12 with version 3 gives "12_3".
        Dim uniqueId As String = aLcId & "_" & aLcVersion
        If _lifeCycleCache.ContainsKey(uniqueId) Then
            ' The caller receives the cached list instance itself, so changing it changes what
            ' later calls get for the same lifecycle.
            aStatuses = _lifeCycleCache(uniqueId)
            Return
        End If
        ' All transitions of this lifecycle version are loaded once and passed on to
        ' GetPreviousStatuses, so it gets no further database calls.
        Dim lcTrs = Session.Context.RndvLcTr.Where(Function(x) x.LC = aLcId AndAlso x.VERSION = aLcVersion).ToList()
        Dim actStatus As Decimal?
        ' The first transition whose from-status or to-status is active decides; from is checked
        ' before to. If no status is active, actStatus stays Nothing.
        For Each lcTr In lcTrs
            If lcTr.StatusFromDef IsNot Nothing Then
                If lcTr.StatusFromDef.ACTIVE = NullableBool.True Then
                    actStatus = lcTr.StatusFromDef.SS
                    Exit For
                End If
            End If
            If lcTr.StatusToDef IsNot Nothing Then
                If lcTr.StatusToDef.ACTIVE = NullableBool.True Then
                    actStatus = lcTr.StatusToDef.SS
                    Exit For
                End If
            End If
        Next

        StatusModifierProperty.GetPreviousStatuses(actStatus, lcTrs, aStatuses)
        ' The active status itself is excluded, leaving only the statuses before it. Remove drops
        ' only the first occurrence.
        aStatuses.Remove(actStatus)
        ' Dictionary.Add throws on a duplicate key, so the entry is added only when absent.
        If Not _lifeCycleCache.ContainsKey(uniqueId) Then
            _lifeCycleCache.Add(uniqueId, aStatuses)
        End If
    End Sub

    ''' <summary> Get Specification info cards. </summary>
    ''' <param name="aSpecId">  Identifier for Specification root.</param>
    ''' <param name="aVersion"> Version of Spceification.</param>
    Public Function GetSpecificationInfoCards(aSpecId As Decimal, aVersion As Decimal) _
        As IQueryable(Of InfoCardFullDTO) Implements ISpecification.GetSpecificationInfoCards

        Return SpecificationInfoCards.GetAll(aSpecId, aVersion, True)
    End Function

    ''' <summary> Get Specification info cards. </summary>
    ''' <param name="aSpecId">  Identifier for Specification root.</param>
    ''' <param name="aVersion"> Version of Spceification.</param>
    Public Function GetSpecificationInfoCardsLazy(aSpecId As Decimal, aVersion As Decimal) _
        As IQueryable(Of InfoCardFullDTO) Implements ISpecification.GetSpecificationInfoCardsLazy

        Return SpecificationInfoCards.GetLazy(aSpecId, aVersion)
    End Function

    ''' <summary> Get Specification info fields. </summary>
    ''' <param name="aSpecId">  Identifier for Specification root.</param>
    ''' <param name="aVersion"> Version of Spceification.</param>
    ''' <returns>  Specification's info fields. </returns>
    Public Function GetSpecificationInfoFieldsLazy(
        aSpecId As Decimal, aVersion As Decimal, aInfoCardNodeNumber As Decimal) _
        As IQueryable(Of InfoFieldFullDTO) Implements ISpecification.GetSpecificationInfoFieldsLazy

        Return SpecificationInfoFields.GetLazy(aSpecId, aVersion, aInfoCardNodeNumber, True)
    End Function

    ''' <summary> Get Specification info fields of type bill of material. </summary>
    ''' <param name="aSpecValue">  Value of the Specification.</param>
    ''' <param name="aVersion"> Version of Spceification.</param>
    ''' <returns>  Specification's info fields of type bill of material. </returns>
    Public Function GetSpecificationInfoFieldsOfTypeBoMLazy(
        aSpecValue As String, aVersion As Decimal) _
        As IQueryable(Of BillOfMaterialFullDTO) Implements ISpecification.GetSpecificationInfoFieldsOfTypeBoMLazy

        ' A database query does not return entities added to the context but not yet saved, hence
        ' the change tracker fallback.
        Dim lRndvSp = Session.Context.RndvSp.FirstOrDefault(Function(s) s.SP_VALUE.Equals(aSpecValue) AndAlso s.SP_VERSION = aVersion)
        If lRndvSp Is Nothing Then
            lRndvSp = Session.Context.ChangeTracker.Entries(Of RndvSp).Where(Function(x) x.Entity.SP_VALUE.Equals(aSpecValue) AndAlso x.Entity.SP_VERSION = aVersion).Select(Function(x) x.Entity).FirstOrDefault()
        End If
        ' Thrown only when neither the database nor the tracked entities hold this value and
        ' version.
        If lRndvSp Is Nothing Then Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))

        Dim aSpecDto = New SpecificationHeaderDTO()
        aSpecDto = Assembler.Map(lRndvSp)

        ' ID.Value and Version.Value throw if the mapped header has no id or version.
        Dim aInfoFields = SpecificationInfoFields.GetBomInfoFields(aSpecDto.ID.Value, aSpecDto.Version.Value)

        Return aInfoFields
    End Function

    ''' <summary> Get Specification info fields of type component list . </summary>
    ''' <param name="aSpecId">  Identifier for Specification root.</param>
    ''' <param name="aVersion"> Version of Spceification.</param>
    ''' <returns> Specification's info fields of type component list . </returns>
    Public Function GetSpecificationInfoFieldsOfTypeComponentListLazy(
        aSpecId As Decimal, aVersion As Decimal) _
        As IQueryable(Of InfoFieldFullDTO) Implements ISpecification.GetSpecificationInfoFieldsOfTypeComponentListLazy

        ' SingleOrDefault throws if more than one row matches the id and version.
        Dim lRndvSp = Session.Context.RndvSp.SingleOrDefault(Function(s) s.SP.Equals(aSpecId) AndAlso s.SP_VERSION = aVersion)
        If lRndvSp Is Nothing Then Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))

        Dim aSpec = New SpecificationHeaderDTO()
        aSpec = Assembler.Map(lRndvSp)

        Dim aInfoFields = SpecificationInfoFields.GetComponentListInfoFields(aSpec.ID.Value, aSpec.Version.Value)

        Return aInfoFields
    End Function

    ''' <summary>
    ''' Results follow the order of aListOfMaterials. An empty list gives an empty result. The
    ''' result is an in-memory list, so further query operators run in memory, not in the database.
    ''' </summary>
    Public Function GetParameterValuesFromSpec(aListOfMaterials As List(Of SpecValues), aListOfParams As List(Of Decimal)) As IQueryable(Of ParameterPPSGSpecificationDTO) Implements ISpecification.GetParameterValuesFromSpec
        Dim listOfParamValues As New List(Of ParameterPPSGSpecificationDTO)

        For Each obj As SpecValues In aListOfMaterials
            Dim ppsGs = GetParameterValueFromPs(obj.Specification, obj.SpecificationVersion, aListOfParams)
            For Each ppsG As ParameterPPSGSpecificationDTO In ppsGs
                listOfParamValues.Add(ppsG)
            Next
        Next
        Dim result As IQueryable(Of ParameterPPSGSpecificationDTO) = listOfParamValues.AsQueryable()

        Return result
    End Function

    Public Function GetParameterValueFromPs(aSP As Decimal?, aSP_Version As Decimal?,
                                            aListOfParams As List(Of Decimal)) As List(Of ParameterPPSGSpecificationDTO)
        Dim listOfParameters As New List(Of ParameterPPSGSpecificationDTO)()
        ' An empty aListOfParams matches no rows.
        Dim query = Session.Context.RndvSpIiPpsgRow.Where(
            Function(ps) ps.SP = aSP And ps.SP_VERSION = aSP_Version And aListOfParams.Contains(ps.PR)).ToList()
        For Each quer As RndvSpIiPpsgRow In query
            Dim ppsgsheet = New ParameterPPSGSpecificationDTO()
            ParameterSpecSetAssembler.Map(quer, ppsgsheet)
            ' Each cell fills one property of the row's DTO.
            For Each cel As RndvSpIiPpsgCell In quer.RndvSpIiPpsgCell
                PPSG.SetPropertyValue(ppsgsheet, cel)
            Next
            listOfParameters.Add(ppsgsheet)
        Next
        Return listOfParameters
    End Function

    ''' <summary>
    ''' Output is grouped per specification, in the order of aListOfAttributes. An attribute listed
    ''' twice is added twice. An empty aListOfAttributes returns an empty result.
    ''' </summary>
    Public Function GetAttributeValuesFromSpecs(aListOfMaterials As List(Of SpecValues), aListOfAttributes As List(Of Decimal),
                                                Optional aCreateEmptyIfNotFound As Boolean = True) As IQueryable(Of AttributeDTO) Implements ISpecification.GetAttributeValuesFromSpecs
        Dim listOfAttributes = New List(Of AttributeDTO)()
        If aListOfAttributes.Any() Then
            ' Fetched once before the loop and shared by all specifications.
            Dim lListOfLatestAttributes = GetLatestAttributeValues(aListOfAttributes)
            'for each specification we should find attributes
            For Each spec As SpecValues In aListOfMaterials
                'create flag list for every iterate item
                Dim itemAttrs = New List(Of AttributeDTO)()
                'collect the list of attributes values that were found in in specificaion-items
                itemAttrs = GetAttributeValueFromSpec(spec.Specification, spec.SpecificationVersion, aListOfAttributes)
                For Each pr As Decimal In aListOfAttributes
                    'check this key in list
                    Dim attr As AttributeDTO =
                            itemAttrs.FirstOrDefault(Function(x) x.ID = pr)
                    If attr IsNot Nothing Then
                        'key in list
                        listOfAttributes.Add(attr)
                    Else
                        ' With aCreateEmptyIfNotFound False, or with no latest value, a missing
                        ' attribute is left out of the result.
                        If aCreateEmptyIfNotFound Then
                            'key not in list;
                            'so we have to find the attribute in gloabal attribute list
                            Dim attrLast As AttributeDTO =
                                    lListOfLatestAttributes.FirstOrDefault(Function(x) x.ID = pr)
                            If attrLast IsNot Nothing Then
                                ' Copied because the same latest value serves every specification.
                                ' Setting ParentId on the shared object would reassign it for all
                                ' of them.
                                attrLast = attrLast.CreateCopy(Session)
                                attrLast.ParentId = spec.Specification
                                attrLast.ParentVersion = spec.SpecificationVersion
                                listOfAttributes.Add(attrLast)
                            End If
                        End If
                    End If
                Next
            Next
        End If
        Return listOfAttributes.AsQueryable()
    End Function

#End Region

End Class
End Namespace
