Imports RnD.Common.Interfaces

Namespace Interfaces
''' <summary>
''' Changes the status of configuration entities in the target database.
''' </summary>
Public Interface IStatusModifierApi

#Region "Beginner"

    ''' <summary>
    ''' Deactivates old object
    ''' </summary>
    ''' <param name="aEntity">Entity to deactivate</param>
    Sub DeactivateOldObject(ByVal aEntity As IStatusChangingConfigurationEntity)

#End Region

End Interface
End Namespace
