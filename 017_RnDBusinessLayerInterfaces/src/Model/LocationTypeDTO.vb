' Describes a location type: its identity, descriptions, validity period, lifecycle state and the
' location headers that belong to it. ID, lifecycle status and version, and UNIQUE_ID are exposed
' through interfaces so shared code can handle the type generically. Most members are
' auto-properties; only the lifecycle version and description use explicit backing fields, and
' ObjectType is fixed.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Namespace Model
Public Class LocationTypeDTO
    Inherits BaseDTO
    Implements IHasId
    Implements IDTOWithLifecycle
    Implements IAssignableToWorkspaceDTO

#Region "private variables"
    'private variables
    Private _LifeCycleVersion As System.Nullable(Of Decimal)
    Private _LifeCycleDescription As String
    Private _LifeCycleID As System.Nullable(Of Decimal)

#End Region
#Region "public properties"

    Public Property ID As System.Nullable(Of Decimal) Implements IHasId.ID
    Public Property Description As String
    Public Property EffectiveFrom As System.Nullable(Of DateTimeOffset)
    Public Property EffectiveTill As System.Nullable(Of DateTimeOffset)
    Public Property LogHistory As NullableBool
    ''' <summary>
    ''' Non-nullable, so it reads 0 until set, unlike the nullable ID.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    Public Property GUID As String

    ''' <summary>
    ''' Always reports LocationType. The setter ignores its value, so assigning any other type, for
    ''' example during deserialization, leaves what the getter returns unchanged.
    ''' </summary>
    Public Property [ObjectType] As ObjectType
        Get
            Return Global.RnD.Common.Enums.ObjectType.LocationType
        End Get
        Set(value As ObjectType)
        End Set
    End Property

    Public Property Sequence As Decimal
    Public Property Value As String
    Public Property LocationDescription As String
    Public Property Locations As List(Of LocationHeaderDTO)

    Public Property LifecycleVersion As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
        Get
            Return _LifeCycleVersion
        End Get
        Set(value As System.Nullable(Of Decimal))
            _LifeCycleVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Not part of IDTOWithLifecycle, unlike LifecycleVersion and Status.
    ''' </summary>
    Public Property LifeCycleDescription As String
        Get
            Return _LifeCycleDescription
        End Get
        Set(value As String)
            _LifeCycleDescription = value
        End Set
    End Property
    Public Property StatusStyle1 As String
    ''' <summary>
    ''' LifeCycle is limited by MaxRangeDecimal(12, 0), while ID carries no such attribute in this
    ''' class.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As System.Nullable(Of Decimal)

    Public Property Status As System.Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
    Public Property Active As NullableBool
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String

#End Region
End Class
End Namespace
