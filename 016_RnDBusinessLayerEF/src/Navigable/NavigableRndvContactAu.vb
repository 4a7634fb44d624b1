' Lets a RndvContactAu row reach its RndvAu through NavigableToAttributeBase. The constructor only
' passes on the session, the row and the include-inactive flag.
Imports RnD.Model.EF

Namespace Navigable
    Friend Class NavigableRndvContactAu
        Inherits NavigableToAttributeBase(Of RndvContactAu)

        Public Sub New(
            ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
            ByVal aRndvContactAu As RndvContactAu,
            Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvContactAu, aIncludeInactiveVersions)
        End Sub

    End Class
End Namespace
