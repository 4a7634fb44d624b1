Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvWfTpIp link of a workflow template to its RndvIp (at the version the link leads to), to its step status and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvWfTpIp
    Inherits NavigableBase(Of RndvWfTpIp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvWfTpIp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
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
    ''' The step status of the link (STEP_SS), Nothing when the link has none.
    ''' </summary>
    Public ReadOnly Property RndvSs As RndvSs
        Get
            If mStepStatus Is Nothing AndAlso mNavigableEntity.STEP_SS.HasValue Then
                mStepStatus = Session.Context.RndvSs.FindFast(Session.Context, mNavigableEntity.STEP_SS.Value)
            End If
            Return mStepStatus
        End Get
    End Property
    Private mStepStatus As RndvSs

    Public ReadOnly Property RndvWfTpIpAu As IEnumerable(Of RndvWfTpIpAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvWfTpIpAu.Where(Function(x) x.WF_TP = lLink.WF_TP AndAlso x.WF_TP_VERSION = lLink.VERSION AndAlso x.IP = lLink.IP AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
