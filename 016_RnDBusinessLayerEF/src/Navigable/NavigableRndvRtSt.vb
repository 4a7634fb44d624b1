Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvRtSt link of a request template to its sample type (RndvSt), at the version the link leads to, and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvRtSt
    Inherits NavigableBase(Of RndvRtSt)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvRtSt, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvSt As SampleTypeRecord
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mMaster Is Nothing Then
                Dim lVersion = GetVersion(Of SampleTypeRecord)(mNavigableEntity.ST, mNavigableEntity.ST_VERSION)
                mMaster = Session.Context.RndvSt.FindFast(Session.Context, mNavigableEntity.ST, lVersion)
            End If
            Return mMaster
        End Get
    End Property
    Private mMaster As SampleTypeRecord

    Public ReadOnly Property RndvRtStAu As IEnumerable(Of RndvRtStAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvRtStAu.Where(Function(x) x.RT = lLink.RT AndAlso x.VERSION = lLink.VERSION AndAlso x.ST = lLink.ST AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
