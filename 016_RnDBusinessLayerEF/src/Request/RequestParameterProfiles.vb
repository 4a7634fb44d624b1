Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    ''' <summary>
    ''' The parameter profiles assigned to a request (RndvRqPp), each read from its profile version in
    ''' its context.
    ''' </summary>
    Public Class RequestParameterProfiles
        Inherits SessionObject
        Implements IRequestParameterProfiles

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The profiles come in the request's own sequence (SEQ).
        ''' </summary>
        Public Function GetHeaders(ByVal aRequestId As Decimal) As IQueryable(Of ParameterProfileHeaderDTO) Implements IRequestParameterProfiles.GetHeaders
            ' A profile row joins only when its version, context and all five context keys match
            ' those stored on the request's link row, so each link resolves to one exact profile
            ' variant. The query is returned unexecuted, so it runs only when the caller
            ' enumerates it.
            Return (From lRqPp In Session.Context.RndvRqPp, lPp In Session.Context.RndvPp
                    Where lRqPp.RQ = aRequestId AndAlso lPp.PP = lRqPp.PP AndAlso lPp.VERSION = lRqPp.PP_VERSION AndAlso lPp.CONTEXT = lRqPp.CONTEXT AndAlso
                          lPp.CONTEXT_KEY1 = lRqPp.CONTEXT_KEY1 AndAlso lPp.CONTEXT_KEY2 = lRqPp.CONTEXT_KEY2 AndAlso lPp.CONTEXT_KEY3 = lRqPp.CONTEXT_KEY3 AndAlso
                          lPp.CONTEXT_KEY4 = lRqPp.CONTEXT_KEY4 AndAlso lPp.CONTEXT_KEY5 = lRqPp.CONTEXT_KEY5
                    Order By lRqPp.SEQ
                    Select lPp).Select(CustomMapper.RndvPp_Dto)
        End Function

        ''' <summary>
        ''' The parameter profiles the samples of a request get from its template (RndvRtPp of the
        ''' template version, in their sequence): those whose assignment frequency is due at the
        ''' reference date, evaluated with the request as the context.
        ''' </summary>
        Friend Function InitRqAnalysisDetails(aRequestTemplate As Decimal, aRequestTemplateVersion As Decimal, aRequestId As Decimal, aReferenceDate As DateTimeOffset?) As List(Of ParameterProfileStub)
            Dim lResult As New List(Of ParameterProfileStub)
            ' The template's profiles are loaded once, ordered by SEQ. Skipping profiles below
            ' never reorders the rest, so the result keeps this sequence.
            Dim lTemplateProfiles = Session.Context.RndvRtPp.Where(Function(x) x.RT = aRequestTemplate AndAlso x.VERSION = aRequestTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            ' One evaluator serves every profile in the loop.
            Dim lAssignmentFrequency As New AssignmentFrequency.AssignmentFrequency(Session)
            ' The frequency context lives only for the loop and is disposed before the result is
            ' returned.
            Using lFrequencyContext As New AssignmentFrequency.CustomAssignmentFrequencyContext(Of RequestRecord, RequestFullDTO, Global.RnD.Model.IRequest)(Session, True)
                ' The assignment rules are evaluated against the request found by aRequestId,
                ' mapped by CustomMapper.Map into the DTO form the resolver exposes, so every
                ' profile is judged against the same request.
                lFrequencyContext.SetMapper(Sub(src, dst) CustomMapper.Map(src, dst)).SetContextSourceObject(Session.Context.RndvRq.FindFast(Session.Context, aRequestId))
                For Each lTemplateProfile In lTemplateProfiles
                    ' Each profile is tested at aReferenceDate, not the current time; a profile
                    ' whose frequency rule fails is left out.
                    If Not lAssignmentFrequency.GetAssignmentResult(lTemplateProfile, ObjectType.Request, aReferenceDate, lFrequencyContext.ContextResolver, True) Then
                        Continue For
                    End If
                    ' The stub copies the template row's profile, version, context keys, delay and
                    ' attribute-inheritance flag unchanged.
                    lResult.Add(New ParameterProfileStub With {
                        .ParameterProfile = lTemplateProfile.PP,
                        .ParameterProfileVersion = lTemplateProfile.PP_VERSION,
                        .Context = lTemplateProfile.CONTEXT,
                        .ContextKey1 = lTemplateProfile.CONTEXT_KEY1,
                        .ContextKey2 = lTemplateProfile.CONTEXT_KEY2,
                        .ContextKey3 = lTemplateProfile.CONTEXT_KEY3,
                        .ContextKey4 = lTemplateProfile.CONTEXT_KEY4,
                        .ContextKey5 = lTemplateProfile.CONTEXT_KEY5,
                        .Delay = lTemplateProfile.DELAY,
                        .DelayUnit = lTemplateProfile.DELAY_UNIT,
                        .InheritAttributes = lTemplateProfile.INHERIT_AU})
                Next
            End Using
            ' When the template version has no profiles or none is due, an empty list is returned,
            ' never Nothing.
            Return lResult
        End Function

    End Class

End Namespace
