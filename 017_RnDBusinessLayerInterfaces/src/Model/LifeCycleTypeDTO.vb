' Data carrier for a life cycle type, exposing its UNIQUE_ID as the IAssignableToWorkspaceDTO
' member.
Imports RnD.Common.Interfaces
Namespace Model
Public Class LifeCycleTypeDTO
    Inherits BaseDTO
    Implements IAssignableToWorkspaceDTO

    Public Property ID As Decimal
    Public Property LifeCycleType As String
    Public Property LifeCycleTypeDescription As String

    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

End Class
End Namespace
