' Declares status changes for lifecycle objects, which differ in which transitions are allowed:
' only manual ones, approve and reject, or all of them.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Namespace Common
    Public Interface IStatusModifier
        Sub ModifyStatusWithOnlyManualTransitions(aData As StatusChangeHelperDTO)

        Sub ModifyStatusWithApproveRejectTransitions(aData As StatusChangeHelperDTO)

        ''' <summary>
        ''' This DTO overload saves changes by default and does not skip electronic signature unless
        ''' told to. The entity overloads take a collection, with the comment supplied through a
        ''' separate overload.
        ''' </summary>
        Sub ModifyStatusWithAllTransitions(aStatusId As Decimal?, aDto As Model.Interfaces.IDTOWithLifecycle, Optional aSaveChangesIncluded As Boolean = True, Optional aSkipElectronicSignature As Boolean = False, Optional aComment As String = Nothing)
        Sub ModifyStatusWithAllTransitions(aTargetedStatus As Decimal?, aEntities As IEnumerable(Of IStatusChangingEntity))
        Sub ModifyStatusWithAllTransitions(aTargetedStatus As Decimal?, aEntities As IEnumerable(Of IStatusChangingEntity), aComment As String)

        Sub DeactivateConfigurationObjectBypassingElectronicSignature(aConfigurationEntity As IStatusChangingConfigurationEntity)
    End Interface
End Namespace
