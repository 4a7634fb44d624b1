' Wraps a RndvPtAu entity by passing the session, the entity and the inactive-versions flag, False
' unless given, to NavigableToAttributeBase, adding no members.
Imports RnD.Model.EF

Namespace Navigable

    Friend Class NavigableRndvPtAu
        Inherits NavigableToAttributeBase(Of RndvPtAu)

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection), ByVal aPtAu As RndvPtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aPtAu, aIncludeInactiveVersions)
        End Sub

    End Class

End Namespace
