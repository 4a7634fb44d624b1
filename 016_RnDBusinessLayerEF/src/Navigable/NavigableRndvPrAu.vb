' Wraps a RndvPrAu entity through NavigableToAttributeBase and adds a RndvPr property that looks
' up the linked RndvPr on its first read and keeps it in mPr.
Imports RnD.Model.EF

Namespace Navigable

    Friend Class NavigableRndvPrAu
        Inherits NavigableToAttributeBase(Of RndvPrAu)

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection), ByVal aPrAu As RndvPrAu, Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aPrAu, aIncludeInactiveVersions)
            mPr = Nothing
        End Sub

        Public ReadOnly Property RndvPr As RndvPr
            Get
                ' If the lookup finds nothing, mPr stays Nothing, so the search runs again on each
                ' later read.
                If mPr Is Nothing Then
                    ' The RndvPr version to fetch comes from GetVersion, which takes the entity's
                    ' PR and VERSION.
                    Dim mVersionOfPr As Decimal = GetVersion(Of RndvPr)(mNavigableEntity.PR, mNavigableEntity.VERSION)
                    mPr = Session.Context.RndvPr.FindFast(Session.Context, mNavigableEntity.PR, mVersionOfPr)
                End If
                Return mPr
            End Get
        End Property

        Private mPr As RndvPr

    End Class

End Namespace
