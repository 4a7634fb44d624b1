Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF

Namespace Navigable
''' <summary>
''' Follows a parameter profile version to its attributes and to the request template links that
''' lead to it.
''' </summary>
Partial Friend Class NavigableRndvPp
    Inherits NavigableBase(Of RndvPp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aParameterProfile As RndvPp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aParameterProfile, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvPpAu As IEnumerable(Of RndvPpAu)
        Get
            Dim lPp = mNavigableEntity
            Return Session.Context.RndvPpAu.Where(Function(x) x.PP = lPp.PP AndAlso x.VERSION = lPp.VERSION AndAlso x.CONTEXT = lPp.CONTEXT AndAlso
                                                      x.CONTEXT_KEY1 = lPp.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = lPp.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lPp.CONTEXT_KEY3 AndAlso
                                                      x.CONTEXT_KEY4 = lPp.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lPp.CONTEXT_KEY5).ToList()
        End Get
    End Property

    ''' <summary>
    ''' The template version's links to this profile in its context whose profile version leads to
    ''' this version. The version check runs in memory, as in GetRndvRtSts.
    ''' </summary>
    Public Function GetRndvRtPps(ByVal aRequestTemplate As IRequestTemplateInformation) As IEnumerable(Of RndvRtPp)
        Dim lPp = mNavigableEntity
        Return Session.Context.RndvRtPp.Where(Function(x) x.RT = aRequestTemplate.RequestTemplate AndAlso x.VERSION = aRequestTemplate.RequestTemplateVersion AndAlso
                                                  x.PP = lPp.PP AndAlso x.CONTEXT = lPp.CONTEXT AndAlso x.CONTEXT_KEY1 = lPp.CONTEXT_KEY1 AndAlso
                                                  x.CONTEXT_KEY2 = lPp.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lPp.CONTEXT_KEY3 AndAlso
                                                  x.CONTEXT_KEY4 = lPp.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lPp.CONTEXT_KEY5).ToList().
            Where(Function(x) VersionValidator.GetActiveVersion(Of RndvPp)(x.PP, x.PP_VERSION, x.CONTEXT, x.CONTEXT_KEY1, x.CONTEXT_KEY2, x.CONTEXT_KEY3, x.CONTEXT_KEY4, x.CONTEXT_KEY5) = lPp.VERSION).ToList()
    End Function
End Class
End Namespace
