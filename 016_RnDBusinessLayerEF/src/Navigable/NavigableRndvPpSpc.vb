' Navigates from a RndvPpSpc row to its RndvPr, resolving the parameter version once and then
' loading and keeping the RndvPr itself.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    Friend Class NavigableRndvPpSpc
        Inherits NavigableBase(Of RndvPpSpc)

        Public Sub New(
              ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aNavigableEntity As RndvPpSpc,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aNavigableEntity, aIncludeInactiveVersions)
        End Sub

        Protected ReadOnly Property PrVersion As Decimal
            Get
                If Not mPrVersion.HasValue Then
                    ' Unlike RndvIpIePs, this uses GetVersion, so the include-inactive flag
                    ' applies and a parameter without a usable version may raise instead of
                    ' yielding 0.
                    mPrVersion = GetVersion(Of RndvPr)(mNavigableEntity.PR, mNavigableEntity.PR_VERSION)
                End If
                Return mPrVersion
            End Get
        End Property
        Dim mPrVersion As Decimal? = Nothing

        Dim mParameterDefinition As RndvPr = Nothing
        Public ReadOnly Property RndvPr As RndvPr
            Get
                ' A Nothing result is not kept, so the lookup repeats on the next read.
                If mParameterDefinition Is Nothing Then
                    mParameterDefinition = Session.Context.RndvPr.FindFast(Session.Context, mNavigableEntity.PR, PrVersion)
                End If
                Return mParameterDefinition
            End Get
        End Property
    End Class
End Namespace
