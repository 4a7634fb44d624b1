' Wraps a RndvPrMtAu entity by passing the session, the entity and the inactive-versions flag,
' False unless given, to NavigableToAttributeBase, adding no members.
Imports RnD.Model.EF

Namespace Navigable

    Friend Class NavigableRndvPrMtAu
        Inherits NavigableToAttributeBase(Of RndvPrMtAu)

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection), ByVal aPrMtAu As RndvPrMtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aPrMtAu, aIncludeInactiveVersions)
        End Sub

    End Class

End Namespace
