' Lets a RndvWfTpAu row reach its RndvAu through NavigableToAttributeBase; the constructor only
' forwards session, row and include-inactive flag, adding nothing.
Imports RnD.Model.EF

Namespace Navigable
    Friend Class NavigableRndvWfTpAu
        Inherits NavigableToAttributeBase(Of RndvWfTpAu)

        Public Sub New(
              ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aStAu As RndvWfTpAu,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aStAu, aIncludeInactiveVersions)
        End Sub

    End Class
End Namespace
