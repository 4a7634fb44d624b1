Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvFrIp link of a frame to its RndvIp (at the version the link leads to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvFrIp
    Inherits NavigableBase(Of RndvFrIp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvFrIp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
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

    ''' <summary>
    ''' The link's attributes: those of the frame version, context, info profile and sequence.
    ''' </summary>
    Public ReadOnly Property RndvFrIpAu As IEnumerable(Of RndvFrIpAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvFrIpAu.Where(Function(x) x.FR = lLink.FR AndAlso x.FR_VERSION = lLink.FR_VERSION AndAlso x.CONTEXT = lLink.CONTEXT AndAlso x.IP = lLink.IP AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
