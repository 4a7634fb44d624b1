Namespace Navigable
    ''' <summary>
    ''' Holds the session and the linking record. Every navigable subclass reads its keys and
    ''' versions from this record.
    ''' </summary>
    Friend MustInherit Class NavigableBase(Of TNavigableEntity As RnD.Common.IEntity)
        Inherits Base.SessionObject

        Public Sub New(
              ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aNavigableEntity As TNavigableEntity,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession)
            mIncludeInactiveVersions = aIncludeInactiveVersions
            mNavigableEntity = aNavigableEntity
        End Sub

        Protected ReadOnly mIncludeInactiveVersions As Boolean
        Protected ReadOnly mNavigableEntity As TNavigableEntity

    End Class

End Namespace
