' Lets a RndvPltAu row reach its RndvAu through NavigableToAttributeBase; the constructor only
' forwards the session, row and include-inactive flag and adds no members.
Imports RnD.Model.EF

Namespace Navigable
    Friend Class NavigableRndvPltAu
        Inherits NavigableToAttributeBase(Of RndvPltAu)

        Public Sub New(
              ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aPltAu As RndvPltAu,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aPltAu, aIncludeInactiveVersions)
        End Sub

    End Class
End Namespace
