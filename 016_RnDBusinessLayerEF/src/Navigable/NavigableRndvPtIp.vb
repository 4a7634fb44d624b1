' Wraps an RndvPtIp row and resolves the info profile it references from its IP and IP_VERSION
' values. The version is chosen by GetVersion from the base class, and the looked-up record is
' cached once found.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Namespace Navigable
Partial Friend Class NavigableRndvPtIp
    Inherits NavigableBase(Of RndvPtIp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aPtIp As RndvPtIp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aPtIp, aIncludeInactiveVersions)
    End Sub

    Private mInfoProfile As RndvIp
    Public ReadOnly Property RndvIp As RndvIp
        Get
            If mInfoProfile Is Nothing Then
                Dim lInfoProfileVersion = GetVersion(Of RndvIp)(mNavigableEntity.IP, mNavigableEntity.IP_VERSION)
                mInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, mNavigableEntity.IP, lInfoProfileVersion)
            End If
            Return mInfoProfile
        End Get
    End Property
End Class
End Namespace
