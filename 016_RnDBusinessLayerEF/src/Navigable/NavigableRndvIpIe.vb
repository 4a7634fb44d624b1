Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    ''' <summary>
    ''' Wraps an info field of an info profile (RndvIpIe) and lazily loads its info field
    ''' definition (RndvIe) in the version the link names, resolved as NavigableRndvIpIePs does.
    ''' </summary>
    Friend Class NavigableRndvIpIe
        Inherits NavigableBase(Of RndvIpIe)

        Public Sub New(
                ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
                ByVal aIpIe As RndvIpIe,
                Optional ByVal aIncludeInactiveVerions As Boolean = False)
            MyBase.New(aSession, aIpIe, aIncludeInactiveVerions)
        End Sub

        Dim mInfoField As RndvIe = Nothing
        Public ReadOnly Property RndvIe As RndvIe
            Get
                If mInfoField Is Nothing Then
                    ' A link without a version asks for the active one (-1).
                    Dim lVersion As Decimal = GetVersion(Of RndvIe)(mNavigableEntity.IE, If(mNavigableEntity.IE_VERSION, -1D))
                    mInfoField = Session.Context.RndvIe.FindFast(Session.Context, mNavigableEntity.IE, lVersion)
                End If
                Return mInfoField
            End Get
        End Property
    End Class
End Namespace
