' Adapts an RndvRtIpAu link row to NavigableToAttributeBase, passing the session, row and
' inactive-versions flag straight to the base constructor.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Namespace Navigable

Friend Class NavigableRndvRtIpAu
    Inherits NavigableToAttributeBase(Of RndvRtIpAu)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aRndvRtIpAu As RndvRtIpAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aRndvRtIpAu, aIncludeInactiveVersions)
    End Sub

End Class
End Namespace
