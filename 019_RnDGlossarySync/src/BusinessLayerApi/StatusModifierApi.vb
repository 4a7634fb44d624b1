Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF

Namespace BusinessLayerApi
    ''' <summary>
    ''' The synchronisation's way into the business layer's status changes: the older version of a
    ''' transferred configuration object is deactivated in the target database by 016's StatusModifier,
    ''' on the target unit of work's session, without an electronic signature (no user signs a sync run).
    ''' </summary>
    Public Class StatusModifierApi
        Implements IStatusModifierApi

        Private ReadOnly mSession As ISession(Of RnDConnection)

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            mSession = aSession
        End Sub

        Public Sub DeactivateOldObject(ByVal aEntity As IStatusChangingConfigurationEntity) Implements IStatusModifierApi.DeactivateOldObject
            Dim lStatusModifier As New Global.RnD.BusinessLayer.EF.Common.StatusModifier(mSession)
            lStatusModifier.DeactivateConfigurationObjectBypassingElectronicSignature(aEntity)
        End Sub
    End Class
End Namespace
