Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvPpPr link of a parameter profile to its RndvPr (at the version the link leads to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvPpPr
    Inherits NavigableBase(Of RndvPpPr)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvPpPr, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvPr As RndvPr
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mMaster Is Nothing Then
                ' A link without PR_VERSION follows the current version (-1).
                Dim lVersion = GetVersion(Of RndvPr)(mNavigableEntity.PR, If(mNavigableEntity.PR_VERSION, -1D))
                mMaster = Session.Context.RndvPr.FindFast(Session.Context, mNavigableEntity.PR, lVersion)
            End If
            Return mMaster
        End Get
    End Property
    Private mMaster As RndvPr

    Public ReadOnly Property RndvPpPrAu As IEnumerable(Of RndvPpPrAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvPpPrAu.Where(Function(x) x.PP = lLink.PP AndAlso x.VERSION = lLink.VERSION AndAlso x.CONTEXT = lLink.CONTEXT AndAlso x.CONTEXT_KEY1 = lLink.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = lLink.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lLink.CONTEXT_KEY3 AndAlso x.CONTEXT_KEY4 = lLink.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lLink.CONTEXT_KEY5 AndAlso x.PR = lLink.PR AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
