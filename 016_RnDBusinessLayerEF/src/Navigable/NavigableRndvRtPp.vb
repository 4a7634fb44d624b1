Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Navigable
''' <summary>
''' Follows a request template's parameter profile link to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvRtPp
    Inherits NavigableBase(Of RndvRtPp)

    ''' <summary>
    ''' The link and the inactive-version flag go straight to the base class; this type adds no
    ''' state of its own.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvRtPp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    ''' <summary>
    ''' A fresh query runs on every read and nothing is cached. Unlike the other link types, the
    ''' match has no SEQ.
    ''' </summary>
    Public ReadOnly Property RndvRtPpAus As IEnumerable(Of RndvRtPpAu)
        Get
            Dim lLink = mNavigableEntity
            ' The match uses the template, version, profile, context and all five context keys,
            ' compared exactly as they are stored on the link, with no blank-to-space conversion.
            Return Session.Context.RndvRtPpAu.Where(Function(x) x.RT = lLink.RT AndAlso x.VERSION = lLink.VERSION AndAlso x.PP = lLink.PP AndAlso x.CONTEXT = lLink.CONTEXT AndAlso
                                                        x.CONTEXT_KEY1 = lLink.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = lLink.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lLink.CONTEXT_KEY3 AndAlso
                                                        x.CONTEXT_KEY4 = lLink.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lLink.CONTEXT_KEY5).ToList()
        End Get
    End Property
End Class
End Namespace
