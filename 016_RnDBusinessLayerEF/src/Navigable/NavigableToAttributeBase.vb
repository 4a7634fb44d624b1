Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    ''' <summary>
    ''' Base for rows that link to a RndvAu attribute. It exposes that RndvAu as a lazily loaded,
    ''' cached property built on TryGetVersion.
    ''' </summary>
    Friend MustInherit Class NavigableToAttributeBase(Of TNavigableEntity As IAttributeEntity)
        Inherits NavigableBase(Of TNavigableEntity)

        Public Sub New(
              ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aNavigableEntity As TNavigableEntity,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aNavigableEntity, aIncludeInactiveVersions)
        End Sub

        Private mRndvAu As RndvAu = Nothing
        Public ReadOnly Property RndvAu() As RndvAu
            Get
                If mRndvAu Is Nothing Then
                    ' Uses TryGetVersion rather than GetVersion, so a missing attribute version
                    ' yields Nothing instead of an exception.
                    Dim lAuVersion = TryGetVersion(Of RndvAu)(mNavigableEntity.AU, mNavigableEntity.AU_VERSION)
                    ' 0 means there is no version to follow. Nothing is then returned without
                    ' caching, so each read repeats the version lookup.
                    If lAuVersion = 0D Then
                        Return Nothing
                    End If

                    mRndvAu = Session.Context.RndvAu.FindFast(Session.Context, mNavigableEntity.AU, lAuVersion)
                End If

                Return mRndvAu
            End Get
        End Property

    End Class
End Namespace
