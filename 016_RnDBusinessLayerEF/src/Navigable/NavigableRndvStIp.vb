Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvStIp link to its RndvIp (at the version the link leads to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvStIp
    Inherits NavigableBase(Of RndvStIp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvStIp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvIp As RndvIp
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mMaster Is Nothing Then
                Dim lVersion = GetVersion(Of RndvIp)(mNavigableEntity.IP, mNavigableEntity.IP_VERSION)
                mMaster = Session.Context.RndvIp.FindFast(Session.Context, mNavigableEntity.IP, lVersion)
            End If
            Return mMaster
        End Get
    End Property
    Private mMaster As RndvIp

    Public ReadOnly Property RndvStIpAu As IEnumerable(Of RndvStIpAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvStIpAu.Where(Function(x) x.ST = lLink.ST AndAlso x.VERSION = lLink.VERSION AndAlso x.IP = lLink.IP AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
