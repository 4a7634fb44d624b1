Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvPrMt link to its RndvMt (at the version the link leads to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvPrMt
    Inherits NavigableBase(Of RndvPrMt)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvPrMt, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvMt As RndvMt
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mMaster Is Nothing Then
                Dim lVersion = GetVersion(Of RndvMt)(mNavigableEntity.MT, mNavigableEntity.MT_VERSION)
                mMaster = Session.Context.RndvMt.FindFast(Session.Context, mNavigableEntity.MT, lVersion)
            End If
            Return mMaster
        End Get
    End Property
    Private mMaster As RndvMt

    Public ReadOnly Property RndvPrMtAu As IEnumerable(Of RndvPrMtAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvPrMtAu.Where(Function(x) x.PR = lLink.PR AndAlso x.VERSION = lLink.VERSION AndAlso x.MT = lLink.MT AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
