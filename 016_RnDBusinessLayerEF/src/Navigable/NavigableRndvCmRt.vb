' Navigates from a RndvCmRt row to its RequestTemplateRecord, loading the record on first read and
' keeping it.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Navigable
    Friend Class NavigableRndvCmRt
        Inherits NavigableBase(Of RndvCmRt)

        Public Sub New(
            ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection),
            ByVal aCmRt As RndvCmRt,
            Optional ByVal aIncludeInactiveVersions As Boolean = False)
            MyBase.New(aSession, aCmRt, aIncludeInactiveVersions)
        End Sub

        Dim mRt As RequestTemplateRecord = Nothing
        Public ReadOnly Property RndvRt() As RequestTemplateRecord
            Get
                If mRt Is Nothing Then
                    ' Calls GetActiveVersion directly instead of the base GetVersion, so the
                    ' include-inactive flag has no effect here. A Nothing result is not kept, so
                    ' the lookup repeats.
                    mRt = Session.Context.RndvRt.FindFast(Session.Context, mNavigableEntity.RT, VersionValidator.GetActiveVersion(Of RequestTemplateRecord)(mNavigableEntity.RT, mNavigableEntity.RT_VERSION))
                End If
                Return mRt
            End Get
        End Property
    End Class
End Namespace
