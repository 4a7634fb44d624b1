' Gathers attribute values and source-specification details for the Specification business object,
' reading through the shared Session context. Bill-of-material attributes are handed to a
' BillOfMaterialAttributesGetter. Specification attributes come from the Attributes headers,
' filtered by ID. Latest values are found by taking each attribute's highest version and loading
' it through Attribute.GetFull. GetSourceSpecificationData combines spec, frame, material and
' optional context rows into one SourceSpecificationDTO.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Common.Enums.AttributeGroupsEnum
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Specification

Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification


    Public Function GetAttributeValuesFromBoM(aExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aListOfAttributes As List(Of Decimal)) As List(Of RndvBomItemAu) Implements ISpecification.GetAttributeValuesFromBoM

        ' The getter is built per call on the current Session, so any filtering of the requested
        ' IDs happens inside it.
        Dim lBomAttributeGetter = New BillOfMaterialAttributesGetter(Session, aExplosionItem)
        Dim lResult = lBomAttributeGetter.GetBoMAttributes(aListOfAttributes)

        Return lResult
    End Function

    Public Function GetAttributeValueFromSpec(ByVal aSP As Decimal?, ByVal aSP_Version As Decimal?, ByVal aListOfAttributes As List(Of Decimal)) As List(Of AttributeDTO) Implements ISpecification.GetAttributeValueFromSpec

        ' The result keeps the headers' order, not the order of aListOfAttributes; IDs with no
        ' matching header are simply absent.
        Dim result = Attributes.GetHeaders(aSP, aSP_Version) _
            .ToList() _
            .Where(Function(uvAu)
                       Return aListOfAttributes.Contains(uvAu.ID)
                   End Function) _
            .ToList()

        Return result
    End Function

    Public Function GetLatestAttributeValues(ByVal aListOfAttributes As List(Of Decimal)) As List(Of AttributeDTO) Implements ISpecification.GetLatestAttributeValues

        Dim result = New List(Of AttributeDTO)()

        ' Each ID costs one version query plus one GetFull call, and IDs with no RndvAu rows are
        ' skipped, so the result can be shorter than the input. A duplicated ID yields a
        ' duplicated entry. Example: versions 1, 3, 2 lead to GetFull(item, 3, ...).
        For Each item In aListOfAttributes
            Dim lAuVersions = Me.Session.Context.RndvAu.Where(Function(lUvau) lUvau.AU = item).Select(Function(lUvau) lUvau.VERSION).ToList()
            If lAuVersions.Any() Then
                Dim lLatestVersion = lAuVersions.Max()
                Dim lAttributeValue = Me.Attribute.GetFull(item, lLatestVersion, True, False, True)
                result.Add(lAttributeValue)
            End If
        Next

        Return result

    End Function

    Public Function GetSourceSpecificationData(aSpecId As Decimal, aVersion As Decimal) As SourceSpecificationDTO Implements ISpecification.GetSourceSpecificationData
        Dim result = New SourceSpecificationDTO()
        Dim lSpContext As RndvSpContext = Nothing
        ' All versions are loaded once and reused both to pick the requested version and to fill
        ' AvailableVersions.
        Dim lSpecs = Me.Session.Context.RndvSp.Where(Function(spec) spec.SP = aSpecId).ToList()
        Dim sp = lSpecs.Where(Function(spec) spec.SP_VERSION = aVersion).FirstOrDefault()
        ' Expects the requested version to exist and to have a lifecycle, since sp and LC are
        ' read without checks; an unset CONTEXT is read as 0 (taken before the query, which cannot
        ' translate GetValueOrDefault).
        Dim lContext As Decimal = sp.CONTEXT.GetValueOrDefault()
        ' The frame is matched on the spec's frame and frame version plus its context, with 0
        ' standing for an unset context.
        Dim lFr = Me.Session.Context.RndvFr.Where(Function(fr) fr.FR = sp.FR AndAlso fr.FR_VERSION = sp.FR_VERSION AndAlso
                                                               fr.CONTEXT = lContext).FirstOrDefault()
        ' The material is matched by value, taking the first row whose MA_VALUE equals the spec's
        ' SP_VALUE.
        Dim lMa = Me.Session.Context.RndvMaterial.Where(Function(ma) ma.MA_VALUE = sp.SP_VALUE).FirstOrDefault()

        ' Only a nonzero context has context keys. For 0 or Nothing, lSpContext stays Nothing and
        ' ContextKey1 to ContextKey5 keep their defaults.
        If sp.CONTEXT IsNot Nothing AndAlso sp.CONTEXT <> 0 Then
            lSpContext = Me.Session.Context.RndvSpContext.Where(Function(sContext) sContext.SP = sp.SP AndAlso sContext.SP_VERSION = sp.SP_VERSION AndAlso sContext.MA = lMa.MA AndAlso sContext.CONTEXT = sp.CONTEXT.Value).FirstOrDefault()
        End If

        result.MaterialValue = lMa.MA_VALUE
        result.SpecificationDescription = sp.DESCRIPTION
        result.FrameShortDescription = lFr.FR_VALUE
        result.SpecificationType = sp.STYPE
        result.SpecificationLifeCycleId = sp.LC.Value
        ' This lists every stored version of the spec, including the requested one, in query
        ' order.
        result.AvailableVersions = lSpecs.Select(Function(item) item.SP_VERSION).ToList()
        result.Context = sp.CONTEXT.GetValueOrDefault()
        ' Frame contexts are looked up by the frame's value rather than its id.
        result.FrameContexts = Me.Frame.GetFrameContexts(lFr.FR_VALUE).FrameContexts
        If lSpContext IsNot Nothing Then
            result.ContextKey1 = lSpContext.SP_KEY1
            result.ContextKey2 = lSpContext.SP_KEY2
            result.ContextKey3 = lSpContext.SP_KEY3
            result.ContextKey4 = lSpContext.SP_KEY4
            result.ContextKey5 = lSpContext.SP_KEY5
        End If

        Return result
    End Function

End Class


End Namespace
