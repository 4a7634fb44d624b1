Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
''' <summary>
''' Follows a RndvStPp link to its RndvPp (at the version the link leads to) and to the link's attributes.
''' </summary>
Partial Friend Class NavigableRndvStPp
    Inherits NavigableBase(Of RndvStPp)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aLink As RndvStPp, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aLink, aIncludeInactiveVersions)
    End Sub

    Public ReadOnly Property RndvPp As RndvPp
        Get
            ' Only a found record is kept, so a missing one is looked up again on the next read.
            If mMaster Is Nothing Then
                ' A profile version is resolved within the link's context.
                Dim lVersion = VersionValidator.GetActiveVersion(Of RndvPp)(mNavigableEntity.PP, mNavigableEntity.PP_VERSION, mNavigableEntity.CONTEXT, mNavigableEntity.CONTEXT_KEY1, mNavigableEntity.CONTEXT_KEY2, mNavigableEntity.CONTEXT_KEY3, mNavigableEntity.CONTEXT_KEY4, mNavigableEntity.CONTEXT_KEY5)
                mMaster = Session.Context.RndvPp.FindFast(Session.Context, mNavigableEntity.PP, lVersion, mNavigableEntity.CONTEXT, mNavigableEntity.CONTEXT_KEY1, mNavigableEntity.CONTEXT_KEY2, mNavigableEntity.CONTEXT_KEY3, mNavigableEntity.CONTEXT_KEY4, mNavigableEntity.CONTEXT_KEY5)
            End If
            Return mMaster
        End Get
    End Property
    Private mMaster As RndvPp

    Public ReadOnly Property RndvStPpAu As IEnumerable(Of RndvStPpAu)
        Get
            Dim lLink = mNavigableEntity
            Return Session.Context.RndvStPpAu.Where(Function(x) x.ST = lLink.ST AndAlso x.VERSION = lLink.VERSION AndAlso x.PP = lLink.PP AndAlso x.CONTEXT = lLink.CONTEXT AndAlso x.CONTEXT_KEY1 = lLink.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = lLink.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = lLink.CONTEXT_KEY3 AndAlso x.CONTEXT_KEY4 = lLink.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = lLink.CONTEXT_KEY5 AndAlso x.SEQ = lLink.SEQ).ToList()
        End Get
    End Property
End Class
End Namespace
