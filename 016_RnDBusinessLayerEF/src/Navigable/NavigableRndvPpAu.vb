' Wraps a RndvPpAu entity for navigation by handing the session, the entity and the
' inactive-versions flag, False unless given, to NavigableToAttributeBase.
Imports RnD.Model.EF

Namespace Navigable

    Friend Class NavigableRndvPpAu
        Inherits NavigableToAttributeBase(Of RndvPpAu)

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection), ByVal aPpAu As RndvPpAu, Optional ByVal aIncludeInactiveVerions As Boolean = False)
            MyBase.New(aSession, aPpAu, aIncludeInactiveVerions)
        End Sub

    End Class

End Namespace
