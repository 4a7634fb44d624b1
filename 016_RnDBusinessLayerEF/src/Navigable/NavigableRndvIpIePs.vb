' Navigates from a RndvIpIePs row to the RndvIe and RndvPr it links to. Each target's version is
' resolved once and cached in a nullable field, then used to load the entity, which is itself kept
' once found. The two links follow different version rules: the RndvIe version honours the
' include-inactive flag, while the parameter version does not.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    Friend Class NavigableRndvIpIePs
        Inherits NavigableBase(Of RndvIpIePs)

        Protected ReadOnly Property IeVersion As Decimal
            Get
                If Not mIeVersion.HasValue Then
                    ' GetVersion may raise when the info field has no version it can lead to.
                    mIeVersion = GetVersion(Of RndvIe)(mNavigableEntity.IE, mNavigableEntity.IE_VERSION)
                End If
                Return mIeVersion
            End Get
        End Property
        Dim mIeVersion As Decimal? = Nothing

        Protected ReadOnly Property PrVersion As Decimal
            Get
                If Not mPrVersion.HasValue Then
                    mPrVersion = GetParameterVersion(mNavigableEntity.PR, mNavigableEntity.PR_VERSION)
                End If
                Return mPrVersion
            End Get
        End Property
        Dim mPrVersion As Decimal? = Nothing

        Protected Function GetParameterVersion(ByVal aId As Decimal, ByVal aVersion As Decimal) As Decimal
            ' Always takes the active-or-default version, whatever the include-inactive flag says,
            ' and yields 0 instead of raising when the parameter has none.
            Dim mActiveParameter = VersionValidator.TryGetActiveOrDefaultVersion(Of Global.RnD.Model.EF.RndvPr)(aId, aVersion, False)
            If mActiveParameter IsNot Nothing Then
                Return mActiveParameter.Version
            End If
            Return 0D
        End Function

        Public Sub New(
                ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
                ByVal aIpIePs As RndvIpIePs,
                Optional ByVal aIncludeInactiveVerions As Boolean = False)
            MyBase.New(aSession, aIpIePs, aIncludeInactiveVerions)
        End Sub


        Dim mInfoField As RndvIe = Nothing
        Public ReadOnly Property RndvIe As RndvIe
            Get
                ' Only a found entity is kept; if FindFast returns Nothing, the lookup runs again
                ' on the next read.
                If mInfoField Is Nothing Then
                    mInfoField = Session.Context.RndvIe.FindFast(Session.Context, mNavigableEntity.IE, IeVersion)
                End If
                Return mInfoField
            End Get
        End Property

        Dim mParameter As RndvPr = Nothing
        Public ReadOnly Property RndvPr As RndvPr
            Get
                If mParameter Is Nothing Then
                    mParameter = Session.Context.RndvPr.FindFast(Session.Context, mNavigableEntity.PR, PrVersion)
                End If
                Return mParameter
            End Get
        End Property
    End Class
End Namespace
