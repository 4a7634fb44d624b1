' Lets a RndvWfTpIpAu row reach its RndvAu through NavigableToAttributeBase. The constructor only
' hands the session, row and include-inactive flag to the base.
Imports RnD.Model.EF

Namespace Navigable
    Friend Class NavigableRndvWfTpIpAu
        Inherits NavigableToAttributeBase(Of RndvWfTpIpAu)

        Public Sub New(
            ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
            ByVal aRndvWfTpIpAu As RndvWfTpIpAu,
            Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aRndvWfTpIpAu, aIncludeInactiveVersions)
        End Sub

    End Class
End Namespace
