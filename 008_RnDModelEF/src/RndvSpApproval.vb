' Maps one approval record, identified by the four-part key SP, SP_VERSION, US and SS, with
' navigation properties to the related RndvSp, RndvUs and RndvSs entities. The pass state is
' stored as the string PASSED_STR, and PASSED converts it to and from NullableBool, so both views
' reflect the same stored value.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Partial Public Class RndvSpApproval
    Inherits BaseEntity
    Implements IApprovalEntity

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property US() As Decimal
    <EntityKey(4)> Public Property SS() As Decimal
    Public Property APPROVAL_DATE() As Nullable(Of DateTimeOffset)

    Private _PASSED_STR As String

    <Obsolete()>
    Public Property PASSED_STR() As String
        Get
            Return _PASSED_STR
        End Get
        Protected Set(value As String)
            _PASSED_STR = value
        End Set
    End Property

    Public Property PASSED As NullableBool Implements IApprovalEntity.PASSED

        Get
            Return EdmFunctions.ConvertNullableBool(PASSED_STR)
        End Get
        Set(value As NullableBool)
            PASSED_STR = value.GetDescription()
        End Set
    End Property

    Public Property MUST_APPROVE() As Boolean

    Public Overridable Property RndvUs() As RndvUs
    Public Overridable Property RndvSp() As RndvSp
    Public Overridable Property RndvSs() As RndvSs

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function
End Class
