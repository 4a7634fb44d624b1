Namespace Navigable
    Class NavigableRndvStPpAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvStPpAu)
        ''' <summary>
        ''' When a caller omits aIncludeInactiveVersions, it defaults to False and that False
        ''' reaches the base.
        ''' </summary>
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aStPpAu As RnD.Model.EF.RndvStPpAu, Optional aIncludeInactiveVersions As Boolean = False)
            ' The arguments are forwarded in order with no check here, so a Nothing entity reaches
            ' the base as is.
            MyBase.New(aSession, aStPpAu, aIncludeInactiveVersions)
        End Sub
    End Class

    ''' <summary>
    ''' This wrapper has the same shape as NavigableRndvStPpAu and differs only in the type argument
    ''' RndvStIpAu.
    ''' </summary>
    Class NavigableRndvStIpAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvStIpAu)
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRndvStIpAu As RnD.Model.EF.RndvStIpAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvStIpAu, aIncludeInactiveVersions)
        End Sub
    End Class

    Class NavigableRndvUpAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvUpAu)
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRndvUpAu As RnD.Model.EF.RndvUpAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvUpAu, aIncludeInactiveVersions)
        End Sub
    End Class

    ''' <summary>
    ''' The RndvUsAu wrapper repeats the same pattern, so only the entity type distinguishes these
    ''' classes.
    ''' </summary>
    Class NavigableRndvUsAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvUsAu)
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRndvUsAu As RnD.Model.EF.RndvUsAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvUsAu, aIncludeInactiveVersions)
        End Sub
    End Class

    Class NavigableRndvRtPpAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvRtPpAu)
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRtPpAu As RnD.Model.EF.RndvRtPpAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRtPpAu, aIncludeInactiveVersions)
        End Sub
    End Class

    ''' <summary>
    ''' The type argument here is RndvRtRtAu, which is distinct from RndvRtPpAu above.
    ''' </summary>
    Class NavigableRndvRtRtAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvRtRtAu)
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRtRtAu As RnD.Model.EF.RndvRtRtAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRtRtAu, aIncludeInactiveVersions)
        End Sub
    End Class

    Class NavigableRndvWtIpAu
        Inherits NavigableToAttributeBase(Of RnD.Model.EF.RndvWtIpAu)
        ''' <summary>
        ''' To support another entity type, add a class in this same pattern with its own type
        ''' argument.
        ''' </summary>
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aRndvWtIpAu As RnD.Model.EF.RndvWtIpAu, Optional aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvWtIpAu, aIncludeInactiveVersions)
        End Sub
    End Class
End Namespace
