Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Model.EF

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
            Return (From lRqPp In Session.Context.RndvRqPp, lPp In Session.Context.RndvPp
                    Where lRqPp.RQ = aRequestId AndAlso lPp.PP = lRqPp.PP AndAlso lPp.VERSION = lRqPp.PP_VERSION AndAlso lPp.CONTEXT = lRqPp.CONTEXT AndAlso
                          lPp.CONTEXT_KEY1 = lRqPp.CONTEXT_KEY1 AndAlso lPp.CONTEXT_KEY2 = lRqPp.CONTEXT_KEY2 AndAlso lPp.CONTEXT_KEY3 = lRqPp.CONTEXT_KEY3 AndAlso
                          lPp.CONTEXT_KEY4 = lRqPp.CONTEXT_KEY4 AndAlso lPp.CONTEXT_KEY5 = lRqPp.CONTEXT_KEY5
                    Order By lRqPp.SEQ
                    Select lPp).Select(CustomMapper.RndvPp_Dto)
        End Function

    End Class

End Namespace
