Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a request template's child template link to the child (at the version the link leads
''' to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvRtRt
    Inherits NavigableBase(Of RndvRtRt)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvRtRt, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvRtChild As RequestTemplateRecord
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mChild Is Nothing Then
                Dim lVersion = GetVersion(Of RequestTemplateRecord)(mNavigableEntity.RT_CHILD, mNavigableEntity.RT_CHILD_VERSION)
                mChild = Session.Context.RndvRt.FindFast(Session.Context, mNavigableEntity.RT_CHILD, lVersion)
            End If
            Return mChild
        End Get
    End Property
    Private mChild As RequestTemplateRecord

    Public ReadOnly Property RndvRtRtAu As IEnumerable(Of RndvRtRtAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvRtRtAu.Where(Function(x) x.RT = lLink.RT AndAlso x.VERSION = lLink.VERSION AndAlso x.RT_CHILD = lLink.RT_CHILD AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
