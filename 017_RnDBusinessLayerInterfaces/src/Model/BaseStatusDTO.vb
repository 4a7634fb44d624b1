' Holds the common fields of a status record, which StatusTypeDTO and its subclasses extend. It
' exposes UNIQUE_ID through IAssignableToWorkspaceDTO, so statuses can be handled as
' workspace-assignable DTOs.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class BaseStatusDTO : Inherits BaseDTO : Implements IAssignableToWorkspaceDTO

        Public Property ID As Decimal?
        Public Property Name As String
        Public Property ShortDescription As String
        Public Property Description As String

        ''' <summary>
        ''' Used primarily for UID purpose. Matched with real ID=>UID
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        Public Property Color As Byte()
        Public Property Shortchut As Byte()
        Public Property Active As NullableBool
        Public Property AllowModify As AllowModify
        Public Property StatusClass As String
        Public Property SsStyle1 As String
        Public Property SsStyle2 As String

        ''' <summary>
        ''' The getter always returns ObjectType.Status and the setter discards its value, so every
        ''' instance, subclasses included, reports Status whatever is assigned.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.Status
            End Get
            Set(value As ObjectType)
            End Set
        End Property

    End Class

End Namespace
