' Header record of an equipment type: a key, length-bounded short and long descriptions, and the
' UNIQUE_ID used for workspace assignment.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations

Namespace Model
Public Class EquipmentTypeHeaderDTO
    Inherits BaseDTO
    Implements IHasId, IAssignableToWorkspaceDTO
    Public Sub New()
    End Sub
    <Key>
    Public Property ID() As Decimal? Implements IHasId.ID
    <MaxLength(20)>
    Public Property ShortDescription() As String
    <MaxLength(80)>
    Public Property Description() As String
    Public Property UNIQUE_ID() As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    Public ReadOnly Property ObjectType As ObjectType
        Get
            ' Always EquipmentType; unlike the equipment header, this ObjectType is bound to no
            ' versioning interface.
            Return Global.RnD.Common.Enums.ObjectType.EquipmentType
        End Get
    End Property
End Class
End Namespace
