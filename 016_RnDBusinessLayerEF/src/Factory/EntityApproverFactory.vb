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

        ' Any RndvSp, including RndvSp itself, proxy subclasses and deeper subclasses, matches.
        ' Other entities, and a Nothing entity, get Nothing.
        If (TypeOf aEntity Is RndvSp) Then
            Return New SpecificationApprover(mSession, DirectCast(aEntity, RndvSp))
        Else
            Return Nothing
        End If

    End Function

End Class
End Namespace
