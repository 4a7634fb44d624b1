' Lets a RndvSchtAu row reach its RndvAu through NavigableToAttributeBase. The constructor only
' hands the session, row and include-inactive flag to the base.
Imports RnD.Model.EF

Namespace Navigable
    Friend Class NavigableRndvSchtAu
        Inherits NavigableToAttributeBase(Of RndvSchtAu)

        Public Sub New(
             ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
             ByVal aSchtAu As RndvSchtAu,
             Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aSchtAu, aIncludeInactiveVersions)
        End Sub

    End Class
End Namespace
