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

        ''' <summary>
        ''' The version a link leads to: the version validator's active version for the stored one
        ''' (-1 follows the current version). With inactive versions included, a link whose object
        ''' has no active version keeps the active-or-default version instead of failing.
        ''' </summary>
        Protected Function GetVersion(Of TEntity As {Class, Global.RnD.Common.Interfaces.IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aVersion As Decimal) As Decimal
            If mIncludeInactiveVersions Then
                Return VersionValidator.TryGetActiveOrDefaultVersion(Of TEntity)(aId, aVersion).Version
            End If
            Return VersionValidator.GetActiveVersion(Of TEntity)(aId, aVersion)
        End Function

        ''' <summary>
        ''' Like GetVersion, but without raising: 0 when the object has no version the link can
        ''' lead to.
        ''' </summary>
        Protected Function TryGetVersion(Of TEntity As {Class, Global.RnD.Common.Interfaces.IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aVersion As Decimal) As Decimal
            Dim lVersion = If(mIncludeInactiveVersions,
                              VersionValidator.TryGetActiveOrDefaultVersion(Of TEntity)(aId, aVersion),
                              VersionValidator.TryGetActiveVersion(Of TEntity)(aId, aVersion))
            Return If(lVersion Is Nothing, 0D, lVersion.Version)
        End Function

    End Class

End Namespace
