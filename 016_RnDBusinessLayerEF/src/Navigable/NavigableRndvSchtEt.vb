' Navigates from a RndvSchtEt row to its RndvEt, resolving the version once and then loading and
' keeping the RndvEt.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    Friend Class NavigableRndvSchtEt
        Inherits NavigableBase(Of RndvSchtEt)

        Protected ReadOnly Property ETVersion As Decimal
            Get
                If Not mETVersion.HasValue Then
                    ' Passes -1 in place of a stored version, so the link always follows the
                    ' current RndvEt version; the include-inactive flag still applies through
                    ' GetVersion.
                    mETVersion = GetVersion(Of RndvEt)(mNavigableEntity.ET, -1D)
                End If
                Return mETVersion
            End Get
        End Property
        Dim mETVersion As Decimal? = Nothing

        Public Sub New(
              ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
              ByVal aSchtEt As RndvSchtEt,
              Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aSchtEt, aIncludeInactiveVersions)
        End Sub

        Dim mET As RndvEt = Nothing
        Public ReadOnly Property RndvET As RndvEt
            Get
                ' A Nothing result is not kept, so the lookup repeats on the next read.
                If mET Is Nothing Then
                    mET = Session.Context.RndvEt.FindFast(Session.Context, mNavigableEntity.ET, ETVersion)
                End If
                Return mET
            End Get
        End Property
    End Class
End Namespace
