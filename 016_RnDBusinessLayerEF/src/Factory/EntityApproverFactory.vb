Imports RnD.BusinessLayer.EF.Approver
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Approver
Imports RnD.Model.EF
Imports RnD.Common

Namespace Factory
Public Class EntityApproverFactory
    Inherits ObjectFactory

    Private Property mSession As ISession(Of RnDConnection)

    Public Sub New(aSession As ISession(Of RnDConnection))
        mSession = aSession
    End Sub

    Public Function GetEntityApprover(aEntity As IEntity) As IEntityApprover

        ' Only an exact direct base type of RndvSp matches, so RndvSp itself and deeper subclasses
        ' get Nothing. A Nothing entity throws here.
        If (aEntity.GetType().BaseType() Is GetType(RndvSp)) Then
            Return New SpecificationApprover(mSession, DirectCast(aEntity, RndvSp))
        Else
            Return Nothing
        End If

    End Function

End Class
End Namespace
