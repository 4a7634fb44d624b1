' Builds the list of sample types a request may be given, each with how many samples of that exact
' type and version the request already holds. When the request allows any sample type, every
' active sample type that fits the request's context is offered. Otherwise only the sample types
' defined in the request's template version are offered, matched to their template relation rows
' and ordered by position. Both paths load the data into memory before shaping the results.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.SystemSetting
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    Partial Friend Class Request
        Inherits BusinessObject
        Implements IRequest

        ''' <summary>
        ''' aId must have a value, because the existing-sample lookup reads aId.Value.
        ''' </summary>
        Public Function GetAssignableSamples(aId As Decimal?) As IQueryable(Of AssignableSampleTypeDTO) Implements IRequest.GetAssignableSamples
            Dim lReturn As IQueryable(Of AssignableSampleTypeDTO)

            ' The request row supplies the allow-any flag, the context, and the template id and
            ' version that choose and filter the candidates below.
            Dim lRq = Session.Context.RndvRq.FindFast(Session.Context, aId)
            ' Existing samples are reduced to template and version pairs, so each candidate can be
            ' counted against them in memory.
            Dim lExistingSTs = Samples.GetHeaders(aId.Value).Select(Function(lSample) New With {.Template = lSample.TemplateId, .TemplateVersion = lSample.TemplateVersion}).ToList()

            ' Only the exact text "1" turns on the unrestricted path; any other value limits
            ' candidates to the request template.
            If lRq.ALLOW_ANY_ST = "1" Then
                Dim lAllSTs = SampleTypes.GetSampleTypesHeader()

                ' Context filter: with no request context every active type passes; otherwise the
                ' type's context must equal it, and a type with no context gives a null comparison
                ' and is dropped. The count needs both id and version to match: three samples of
                ' template 5 version 2 and one of version 1 give ExistingSamples 3 for type 5
                ' version 2. This path leaves Sequence and Position unset and sets no order.
                lReturn = lAllSTs.Where(Function(x) CInt(x.Active) = 1 AndAlso (Not lRq.CONTEXT.HasValue OrElse ((x.SampleTypeContext = lRq.CONTEXT).HasValue AndAlso (x.SampleTypeContext = lRq.CONTEXT).Value))).ToList() _
                                 .Select(Function(lSampleType) New With {.lSt = lSampleType, .lCount = lExistingSTs.Where(Function(x) x.Template = lSampleType.ID AndAlso x.TemplateVersion = lSampleType.ObjectVersion).Count()}) _
                                 .Select(Function(lSampleTypeAndCount) New AssignableSampleTypeDTO() With {.ID = lSampleTypeAndCount.lSt.ID.Value,
                                                                                                           .Version = lSampleTypeAndCount.lSt.ObjectVersion.Value,
                                                                                                           .Description = lSampleTypeAndCount.lSt.Description,
                                                                                                           .PlannedSamples = lSampleTypeAndCount.lSt.PlannedSamples,
                                                                                                           .ExistingSamples = lSampleTypeAndCount.lCount,
                                                                                                           .ShortDescription = lSampleTypeAndCount.lSt.ShortDescription}).ToList().AsQueryable()
            Else

                ' Get active STs and filter them based on request context
                Dim lAllSTs = SampleTypes.GetHeaders(lRq.RT, lRq.RT_VERSION).
                    Where(Function(lSampleType) CInt(lSampleType.Active) = 1 AndAlso (Not lRq.CONTEXT.HasValue OrElse ((lSampleType.SampleTypeContext = lRq.CONTEXT).HasValue AndAlso (lSampleType.SampleTypeContext = lRq.CONTEXT).Value)))

                ' Populate DTO objects
                Dim lAssignableSamples As IEnumerable(Of AssignableSampleTypeDTO) = lAllSTs _
                    .Select(Function(lSampleType) New With {lSampleType.ID, .Version = lSampleType.ObjectVersion, lSampleType.Description, lSampleType.PlannedSamples, lSampleType.ShortDescription, lSampleType.Sequence}).ToList() _
                    .Join(New RequestTemplate.RequestTemplateSampleTypes(Session).GetFullRelations(lRq.RT, lRq.RT_VERSION), Function(lSt) lSt.ID, Function(lRtSt) lRtSt.ST, Function(lSt, lRtSt) New With {lSt, lRtSt}) _
                    .Where(Function(p) p.lRtSt.Sequence = p.lSt.Sequence) _
                    .Select(Function(p) New With {.lStAndRtSt = p, .lCount = lExistingSTs.Where(Function(x) x.Template = p.lSt.ID AndAlso x.TemplateVersion = p.lSt.Version).Count()}) _
                    .Select(Function(p) New AssignableSampleTypeDTO() With {.ID = p.lStAndRtSt.lSt.ID.Value,
                                                                            .Version = p.lStAndRtSt.lSt.Version.Value,
                                                                            .Description = p.lStAndRtSt.lSt.Description,
                                                                            .PlannedSamples = p.lStAndRtSt.lSt.PlannedSamples,
                                                                            .ExistingSamples = p.lCount,
                                                                            .ShortDescription = p.lStAndRtSt.lSt.ShortDescription,
                                                                            .Sequence = p.lStAndRtSt.lSt.Sequence,
                                                                            .Position = p.lStAndRtSt.lRtSt.Position})

                ' Each type is joined to relation rows with the same type id and kept only where
                ' the sequences match. Position comes from the relation row and sets the order.
                lReturn = lAssignableSamples.OrderBy(Function(x) x.Position).ToList().AsQueryable()
            End If
            ' The result is an in-memory list wrapped as IQueryable, so further queries on it run
            ' in memory, not in the database.
            Return lReturn
        End Function

    End Class

End Namespace
