Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Namespace Navigable
''' <summary>
''' Adapts an RndvRtAu link row to NavigableToAttributeBase, passing the session, row and
''' inactive-versions flag through unchanged.
''' </summary>
Friend Class NavigableRndvRtAu
    Inherits NavigableToAttributeBase(Of RndvRtAu)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aRtAu As RndvRtAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aRtAu, aIncludeInactiveVersions)
    End Sub
End Class
End Namespace
